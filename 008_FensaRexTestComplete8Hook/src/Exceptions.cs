/*
 * Defines the failure raised when a dispatcher call does not finish in time, carrying the last
 * operation status in its message and a fixed HResult for COM callers.
 */
using System;
using System.Windows.Threading;

namespace FensaRex.TestComplete8.Hook
{
    class EMethodCallFailed:Exception
    {
        public EMethodCallFailed(DispatcherOperationStatus status) : base(string.Format(WPFHelpersMessages.sMethodCallFailed, status.ToString()))
        {
            HResult = -2080374783; //0x84000001
        }
    }


    abstract class WPFHelpersMessages
    {
        public static string sMethodCallFailed = "Unable to call the method. Status: {0}";
    }
}
