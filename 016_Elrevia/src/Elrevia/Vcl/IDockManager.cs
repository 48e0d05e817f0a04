/*
 * Contract for a dock manager that places controls, saves and loads its layout through a TStream,
 * and paints its site. BeginUpdate and EndUpdate take no arguments and bracket other calls.
 * Control bounds come back through an out TRect, and PositionDockRect adjusts the caller's
 * rectangle in place.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.GuidAttribute("8619FD79-C281-11D1-AA60-00C04FA370E8")]
    public interface IDockManager
    {
        void BeginUpdate();
        
        void EndUpdate();
        
        /// <summary>
        /// CtlBounds is an out parameter, so the implementation must assign it.
        /// </summary>
        void GetControlBounds(TControl Control, out TRect CtlBounds);
        
        void InsertControl(TControl Control, TAlign InsertAt, TControl DropCtl);
        
        void LoadFromStream(TStream Stream);
        
        /// <summary>
        /// The device context is marshalled as a native-sized unsigned integer.
        /// </summary>
        void PaintSite([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SysUInt)] uint DC);
        
        /// <summary>
        /// DockRect is ref, so the caller's rectangle is read and then overwritten.
        /// </summary>
        void PositionDockRect(TControl Client, TControl DropCtl, TAlign DropAlign, ref TRect DockRect);
        
        void RemoveControl(TControl Control);
        
        void ResetBounds(bool Force);
        
        void SaveToStream(TStream Stream);
        
        void SetReplacingControl(TControl Control);
    }
}
