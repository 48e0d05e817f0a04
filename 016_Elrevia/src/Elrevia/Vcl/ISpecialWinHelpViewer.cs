/*
 * Extends the help viewer contracts with CallWinHelp, which takes a handle, a help file, a 16-bit
 * command and an int data value, and returns a bool.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("1A7B2224-1EAE-4313-BAD6-3C32F8F77085")]
    public interface ISpecialWinHelpViewer : Elrevia.Vcl.IExtendedHelpViewer, Elrevia.Vcl.ICustomHelpViewer
    {
    bool CallWinHelp( int Handle, [System.Runtime.InteropServices.In] string HelpFile, ushort Command, int Data);
    }
}
