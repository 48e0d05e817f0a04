/*
 * Contract that picks one entry from a TStrings list of keywords or contents and returns its
 * choice as an int.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("B0FC9358-5F0E-11D3-A3B9-00C04F79AD3A")]
    public interface IHelpSelector
    {
        int SelectKeyword(Elrevia.Vcl.TStrings Keywords);
        
        int TableOfContents(Elrevia.Vcl.TStrings Contents);
    }
}
