/*
 * Managed declaration of the COM string enumerator, imported by its GUID and based on IUnknown.
 * Its four methods follow the standard enumerator vtable order: Next, Skip, Reset, Clone.
 * PreserveSig returns each HRESULT as an int, so callers must check the result themselves because
 * nothing is thrown. IAutoComplete.Init takes this type as the source of completion strings.
 */
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("00000101-0000-0000-C000-000000000046")]
    public interface IEnumString
    {
        
        /// <summary>
        /// rgelt is marshalled as an array of wide-character strings whose length is taken from
        /// celt (SizeParamIndex 0), so the array must hold at least celt slots. Under the standard
        /// enumerator contract, pceltFetched reports how many slots were filled. For example, if
        /// celt is 4 and only 2 strings remain, pceltFetched comes back as 2.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Next(int celt, [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeParamIndex=0, ArraySubType=System.Runtime.InteropServices.UnmanagedType.LPWStr)] string[] rgelt, out int pceltFetched);
        
        /// <summary>
        /// Moves the enumerator forward by celt items without returning them.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Skip(int celt);
        
        /// <summary>
        /// Sets the position back to the start.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Reset();
        
        /// <summary>
        /// The copy comes back through the out parameter as a separate enumerator.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Clone(out Elrevia.Vcl.IEnumString enm);
    }
}
