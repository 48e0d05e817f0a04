/*
 * Extends ICustomHelpViewer with lookups by topic string and by int context ID. Each Understands
 * method has a Display counterpart that takes the same arguments, and the context calls also take
 * a help file name.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("B0FC9366-5F0E-11D3-A3B9-00C04F79AD3A")]
    public interface IExtendedHelpViewer : Elrevia.Vcl.ICustomHelpViewer
    {
        bool UnderstandsTopic([System.Runtime.InteropServices.In] string Topic);
        
        void DisplayTopic([System.Runtime.InteropServices.In] string Topic);
        
    /// <summary>
    /// Takes the context ID together with the help file name; DisplayHelpByContext receives the
    /// same pair.
    /// </summary>
    bool UnderstandsContext( [System.Runtime.InteropServices.In] int ContextID, [System.Runtime.InteropServices.In] string HelpFileName);
        
        void DisplayHelpByContext([System.Runtime.InteropServices.In] int ContextID, [System.Runtime.InteropServices.In] string HelpFileName);

    }
}
