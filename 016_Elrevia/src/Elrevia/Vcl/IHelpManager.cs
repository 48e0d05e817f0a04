/*
 * Contract that returns an int handle and a help file name, and releases a viewer given an int
 * viewer ID.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("6B0CDB05-C30A-414B-99C4-F11CD195385E")]
    public interface IHelpManager
    {
        int GetHandle();
        
        string GetHelpFile();
        
        void Release([System.Runtime.InteropServices.In] int ViewerID);
    }
}
