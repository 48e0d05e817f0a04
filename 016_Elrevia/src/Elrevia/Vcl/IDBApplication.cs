/*
 * Contract with one method, ProcessMessages, that takes nothing and returns nothing.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("FAA0DF76-EC6A-48AA-9754-2D36DF815C0D")]
    public interface IDBApplication
    {
        
        void ProcessMessages();
    }
}
