/*
 * Contract a help viewer implements: it reports its name, says whether it handles a keyword with
 * an int answer, lists help strings for a keyword, and shows a table of contents or help. It also
 * receives an int ID through NotifyID and offers two shutdown calls, SoftShutDown and ShutDown.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("B0FC9364-5F0E-11D3-A3B9-00C04F79AD3A")]
    public interface ICustomHelpViewer
    {
        string GetViewerName();
        
        int UnderstandsKeyword([System.Runtime.InteropServices.In] string HelpString);
        
        /// <summary>
        /// Returns a new TStringList built from the given help string.
        /// </summary>
        TStringList GetHelpStrings([System.Runtime.InteropServices.In] string HelpString);
        
        bool CanShowTableOfContents();
        
        void ShowTableOfContents();
        
        void ShowHelp([System.Runtime.InteropServices.In] string HelpString);
        
        /// <summary>
        /// ViewerID is the same int type that IHelpManager.Release takes.
        /// </summary>
        void NotifyID([System.Runtime.InteropServices.In] int ViewerID);
        
        void SoftShutDown();
        
        void ShutDown();
    }
}
