/*
 * COM interface imported by its own GUID that repeats IAutoComplete's Init and Enable and then
 * adds SetOptions and GetOptions. An imported COM interface does not inherit vtable slots from
 * another managed interface, so the base methods are declared again first to keep every slot in
 * position. Each method is PreserveSig, so its HRESULT comes back as an int and no exception is
 * raised. Reordering, removing or inserting any declaration shifts the slots and calls the wrong
 * native method.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.GuidAttribute("EAC04BC0-3791-11d2-BB95-0060977B464C")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAutoComplete2
    {
                
            /// <summary>
            /// These first two slots must match IAutoComplete's Init and Enable exactly, including
            /// the native-sized handle and the raw string pointers.
            /// </summary>
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
            int Init([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SysUInt)] uint hwndEdit, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IEnumString punkACL, System.IntPtr pwszRegKeyPath, System.IntPtr pwszQuickComplete);
            
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
            int Enable(Elrevia.Delphi.LongBool fEnable);
        
            /// <summary>
            /// dwFlag is a 32-bit option mask, passed by value.
            /// </summary>
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
            int SetOptions(uint dwFlag);
        
            /// <summary>
            /// The current mask is written back through the ref parameter; check the returned
            /// HRESULT before trusting the value.
            /// </summary>
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
            int GetOptions(ref uint dwFlag);
    }
}
