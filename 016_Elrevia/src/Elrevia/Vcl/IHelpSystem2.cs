/*
 * Contract for showing help by keyword, int context ID or topic, each paired with a help file
 * name, or for showing a table of contents. A selector can be attached with AssignHelpSelector,
 * and UnderstandsKeyword asks about a keyword before showing it.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("48C5336E-71E2-4406-A08E-F915FBA5C9D4")]
    public interface IHelpSystem2
    {
        void ShowHelp([System.Runtime.InteropServices.In] string HelpKeyword, [System.Runtime.InteropServices.In] string HelpFileName);
        
        void ShowContextHelp([System.Runtime.InteropServices.In] int ContextID, [System.Runtime.InteropServices.In] string HelpFileName);
        
        void ShowTableOfContents();
        
        void ShowTopicHelp([System.Runtime.InteropServices.In] string Topic, [System.Runtime.InteropServices.In] string HelpFileName);
        
        void AssignHelpSelector(Elrevia.Vcl.IHelpSelector Selector);
        
        /// <summary>
        /// Takes an int handle, a help file, a 16-bit command and an int data value, and returns a
        /// bool.
        /// </summary>
        bool Hook(int Handle, string HelpFile, ushort Comand, int Data);
        
    bool UnderstandsKeyword([System.Runtime.InteropServices.In] string HelpKeyword, [System.Runtime.InteropServices.In] string HelpFileName);
    }
}
