/*
 * Contract for objects that load their state from a TStream and save it back to one.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("B8CD12A3-267A-11D4-83DA-00C04F60B2DD")]
    public interface IStreamPersist
    {
        void LoadFromStream(TStream Stream);
        
        void SaveToStream(TStream Stream);
    }
}
