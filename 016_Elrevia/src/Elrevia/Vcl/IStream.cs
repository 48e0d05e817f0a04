/*
 * Managed declaration of the COM IStream interface, imported by its GUID and based on IUnknown.
 * The eleven methods are laid out in the standard vtable order, so reordering or removing any of
 * them sends calls to the wrong native slot. Every method is PreserveSig, so failures arrive as
 * HRESULT ints rather than exceptions. Several output counts are raw IntPtr arguments that point
 * to native storage the caller provides. Clone and CopyTo take or return this same interface type.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using System.Runtime.InteropServices;
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Vcl
{
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("0000000C-0000-0000-C000-000000000046")]
    public interface IStream
    {
        
        /// <summary>
        /// pv is marshalled back out with its length taken from cb (SizeParamIndex 1), so the
        /// buffer must hold at least cb bytes. The number of bytes actually read is written through
        /// pcbRead, which under the standard IStream contract may be a null pointer when the count
        /// is not wanted.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Read([System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeParamIndex=1)] byte[] pv, int cb, System.IntPtr pcbRead);
    
        /// <summary>
        /// Only cb bytes of pv are sent to native code, and pv is marshalled in only; the count
        /// written is returned through the pcbWritten pointer.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Write([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeParamIndex=1)] byte[] pv, int cb, System.IntPtr pcbWritten);
        
        /// <summary>
        /// dlibMove is a signed 64-bit offset taken from the origin in dwOrigin. The resulting
        /// position is written as a 64-bit value through libNewPosition.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Seek(long dlibMove, int dwOrigin, System.IntPtr libNewPosition);
        
        /// <summary>
        /// Sets the stream size to libNewSize bytes.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int SetSize(long libNewSize);
        
        /// <summary>
        /// Copies up to cb bytes into stm starting at the current position, and reports the bytes
        /// read and written through the two pointers.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int CopyTo([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Elrevia.Vcl.IStream stm, long cb, System.IntPtr cbRead, System.IntPtr cbWritten);
        
        /// <summary>
        /// grfCommitFlags controls how pending changes are committed.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Commit(int grfCommitFlags);
        
        /// <summary>
        /// Discards changes made since the last Commit.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Revert();
        
        /// <summary>
        /// The region is given as a 64-bit offset and length, together with a lock type;
        /// UnlockRegion must be called with the same three values.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int LockRegion(long libOffset, long cb, int dwLockType);
        
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int UnlockRegion(long libOffset, long cb, int dwLockType);
    
        /// <summary>
        /// Fills tagSTATSTG through the out parameter; grfStatFlag selects which fields are filled.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Stat(out tagSTATSTG statstg, int grfStatFlag);
        
        /// <summary>
        /// Under the standard contract, the clone reads the same data but keeps its own seek
        /// position.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Error)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Clone(out Elrevia.Vcl.IStream stm);
    }
}
