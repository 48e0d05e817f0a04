/*
 * COM interface imported by its GUID and based on IUnknown, declaring Init and Enable in vtable
 * order. PreserveSig makes each method return its HRESULT as an int instead of throwing. Because
 * calls go through vtable slots, the two declarations must stay in this order.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("00BB2762-6A77-11D0-A535-00C04FD7D062")]
    public interface IAutoComplete
    {
            /// <summary>
            /// The edit window handle is marshalled as a native-sized unsigned integer, and the two
            /// string arguments travel as raw pointers that the caller must set up.
            /// </summary>
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
            int Init([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SysUInt)] uint hwndEdit, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IEnumString punkACL, System.IntPtr pwszRegKeyPath, System.IntPtr pwszQuickComplete);
            
            /// <summary>
            /// The flag is passed as a LongBool, so it crosses to COM as a 32-bit value.
            /// </summary>
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
            int Enable(Elrevia.Delphi.LongBool fEnable);
    }
}
