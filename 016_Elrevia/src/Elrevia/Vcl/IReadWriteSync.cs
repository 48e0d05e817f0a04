/*
 * Contract for read/write locking with BeginRead/EndRead and BeginWrite/EndWrite pairs; BeginWrite
 * also returns a bool.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("7B108C52-1D8F-4CDB-9CDF-57E071193D3F")]
    public interface IReadWriteSync
    {
        void BeginRead();
        
        void EndRead();
        
        bool BeginWrite();
        
        void EndWrite();
    }
}
