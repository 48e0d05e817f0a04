/*
 * Runs delegates and reflected method calls on the thread that owns a WPF Dispatcher and blocks
 * the caller until they finish or the wait gives up. Every cross-thread call goes through
 * SyncInvoke, which queues the private InvokeDelegate wrapper with an AuxiliaryStruct holding the
 * target delegate, its arguments, a reset event and a result slot. InvokeDelegate stores the
 * result on the dispatcher thread and then sets the event. This lets a caller whose wait timed out
 * still collect the result once the operation can no longer be aborted. CallMethod and
 * CallStaticMethod run the call directly when the caller already has access, and use SyncInvoke
 * otherwise.
 */
using System;
using System.Reflection;
using System.Threading;
using System.Windows.Threading;
using System.Runtime.InteropServices;
using System.Security;

namespace FensaRex.TestComplete8.Hook
{
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("195E0657-FA8F-4df4-B8AA-1E9E5D4DB53B")]
    [System.Runtime.InteropServices.ComVisible(true)]
    [SuppressUnmanagedCodeSecurity]
    public class WPFInvoker
    {
        /// <summary>
        /// These signatures exist only so the static fields below can bind to the private methods
        /// by name; if a method's signature stops matching, CreateDelegate throws inside the type
        /// initializer.
        /// </summary>
        private delegate void InvokeDelegate_Delegate(AuxiliaryStruct auxStruct);
        private delegate object CallMethodImmediately_Delegate(object instance, string methodName, object[] parameters);
        private delegate object CallStaticMethodImmediately_Delegate(Type type, string methodName, object[] parameters);

        /// <summary>
        /// Shared between the waiting caller and the dispatcher thread: _result is written on the
        /// dispatcher thread, and _event tells the caller when it may read it.
        /// </summary>
        private class AuxiliaryStruct
        {
            public Delegate _delegate;
            public object[] _parameters;
            public ManualResetEvent _event;
            public object _result;
        }

        /// <summary>
        /// With one attempt the loop in SyncInvoke runs once, and SetWaitInterval gives that single
        /// attempt the whole timeout.
        /// </summary>
        const int _attemptCount = 1; 
        /// <summary>
        /// The default wait per attempt is 20 seconds; the field is static, so a change made
        /// through any instance applies to every caller in the process.
        /// </summary>
        private static TimeSpan _waitInterval  = new TimeSpan(0, 0, 20);
        private static Delegate _invokeDelegate = Delegate.CreateDelegate(typeof(InvokeDelegate_Delegate), typeof(WPFInvoker), "InvokeDelegate");
        private static Delegate _callMethodImmediately_Delegate = Delegate.CreateDelegate(typeof(CallMethodImmediately_Delegate), typeof(WPFInvoker), "CallMethodImmediately");
        private static Delegate _callStaticMethodImmediately_Delegate = Delegate.CreateDelegate(typeof(CallStaticMethodImmediately_Delegate), typeof(WPFInvoker), "CallStaticMethodImmediately");

        [return: MarshalAs(UnmanagedType.Interface)]
        public object SyncInvoke([MarshalAs(UnmanagedType.Interface)]object dispatcher, int priority, [MarshalAs(UnmanagedType.Interface)]object delegat, IntPtr param)
        {
            // The COM entry point takes a single pointer argument and wraps it as a one-element
            // argument array.
            return SyncInvoke((Dispatcher) dispatcher, (DispatcherPriority) priority, (Delegate) delegat, new object[] { param });
        }

        public void SetWaitInterval(int timeout)
        {
            // The timeout is in milliseconds and is divided by _attemptCount using integer
            // division, so 20000 with one attempt gives a 20-second wait.
            _waitInterval = new TimeSpan(0, 0, 0, 0, timeout / _attemptCount);
        }

        [ComVisible(false)]
        public static object SyncInvoke(Dispatcher dispatcher, DispatcherPriority priority, Delegate delegat, object[] parameters)
        {
            var lastStatus = DispatcherOperationStatus.Pending;

            for (var i = 0; i < _attemptCount; ++i)
            {
                var aux_struct = new AuxiliaryStruct();
                aux_struct._delegate = delegat;
                // Closed when this attempt ends; an aborted call never reaches it.
                using var wait_event = aux_struct._event = new ManualResetEvent(false);
                aux_struct._parameters = parameters;

                var operation = dispatcher.BeginInvoke(priority, _invokeDelegate, aux_struct);

                // Wait returns the status after at most _waitInterval; Completed means
                // InvokeDelegate has finished and _result is set.
                lastStatus = operation.Wait(_waitInterval);

                switch (lastStatus)
                {
                    case DispatcherOperationStatus.Completed:
                        return aux_struct._result;

                    case DispatcherOperationStatus.Pending:

                        // If Abort succeeds the operation is dropped, and the loop ends in
                        // EMethodCallFailed with status Pending; if Abort fails, the wrapper has
                        // already started, so the caller waits for it with no time limit.
                        if (!operation.Abort())
                        {
                            //The backgroung thread are in progress... We have to wait
                            aux_struct._event.WaitOne(); //after that the _result must be initialized

                            return aux_struct._result;
                        }
                        break;

                    // The operation is already running on the dispatcher thread, so the caller
                    // blocks on the event with no limit until InvokeDelegate's finally block sets
                    // it.
                    case DispatcherOperationStatus.Executing:

                        aux_struct._event.WaitOne();
                        return aux_struct._result;
                }
            }

            // This point is reached only when an attempt was aborted or ended in a status other
            // than Completed, Pending or Executing.
            throw new EMethodCallFailed(lastStatus);
        }


        private static void InvokeDelegate(AuxiliaryStruct auxStruct)
        {
            // An exception from the target is raised on the dispatcher thread; the event is set
            // all the same, so a caller blocked in WaitOne goes on (with a null result).
            try
            {
                // DynamicInvoke writes out and ref values back into _parameters, which is the same
                // array the caller passed to SyncInvoke.
                auxStruct._result = auxStruct._delegate.DynamicInvoke(auxStruct._parameters);
            }
            finally
            {
                auxStruct._event.Set();
            }
        }

        [ComVisible(false)]
        public static object CallMethod(DispatcherObject instance, string methodName, object[] parameters, DispatcherPriority priority)
        {
            // A caller already on the owning thread runs the method directly, without queuing it
            // and without the timeout.
            if (instance.CheckAccess())
            {
                return CallMethodImmediately(instance, methodName, parameters);
            }
            else
                return SyncInvoke(instance.Dispatcher, priority, _callMethodImmediately_Delegate, new object[] { instance, methodName, parameters });
        }

        /// <summary>
        /// Looks up a public instance method by name on the object's runtime type and calls it with
        /// parameters; overloads are resolved from the argument types.
        /// </summary>
        private static object CallMethodImmediately(object instance, string methodName, object[] parameters)
        {
            return instance.GetType().InvokeMember(methodName, BindingFlags.Public | BindingFlags.InvokeMethod | BindingFlags.Instance, 
                                                   null, instance, parameters);
        }


        [ComVisible(false)]
        public static object CallStaticMethod(Type type, string methodName, object[] parameters, DispatcherObject syncObject, DispatcherPriority priority)
        {
            // syncObject only chooses the thread and Dispatcher; the static method itself receives
            // no instance.
            var d = syncObject.Dispatcher;
            if (syncObject.CheckAccess())
            {
                return CallStaticMethodImmediately(type, methodName, parameters);
            }
            else
                return SyncInvoke(d, priority, _callStaticMethodImmediately_Delegate, new object[] { type, methodName, parameters });
        }

        private static object CallStaticMethodImmediately(Type type, string methodName, object[] parameters)
        {
            return type.InvokeMember(methodName, BindingFlags.Public | BindingFlags.InvokeMethod | BindingFlags.Static, null,
                                     null, parameters);
        }
    } // WPFInvoker
}
