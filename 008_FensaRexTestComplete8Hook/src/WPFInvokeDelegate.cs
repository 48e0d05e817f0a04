using System;

namespace FensaRex.TestComplete8.Hook
{
    /// <summary>
    /// Helper delegate that is used to call methods of WPF objects
    /// </summary>
    public delegate void WPFInvokeDelegate(IntPtr data);
}
