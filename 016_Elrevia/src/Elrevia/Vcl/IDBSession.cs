/*
 * Contract for managing passwords held by a session: add one or remove one by its string, or
 * remove all of them at once.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("CC2448FB-B672-4BA2-93F7-77CBEDA815FE")]
    public interface IDBSession
    {
        
        void AddPassword([System.Runtime.InteropServices.In] string APassword);
        
        void RemovePassword([System.Runtime.InteropServices.In] string APassword);
        
        void RemoveAllPasswords();
    }
}
