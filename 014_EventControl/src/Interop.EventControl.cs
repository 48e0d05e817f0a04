/*
 * Wraps a COM control so that .NET code can subscribe to its five events and call its four
 * methods. Subscribing to an event through ItcControlEvents_Event goes to
 * ItcControlEvents_EventProvider. The provider finds the control's connection point and advises
 * one new ItcControlEvents_SinkHelper per subscription, storing the cookie on that helper. When
 * the control raises an event, it calls the matching ItcControlEvents method on each advised
 * helper, and the helper forwards the arguments to its stored delegate. Unsubscribing unadvises
 * the matching helper, and removing the last one releases the connection point so that the next
 * subscription looks it up again.
 */
namespace EventControl
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System;

    /// <summary>
    /// The sink object handed to IConnectionPoint.Advise. Each instance relays the control's event
    /// calls to one stored delegate, and does nothing for any event whose delegate is unset.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ItcControlEvents_SinkHelper : ItcControlEvents
    {
        /// <summary>
        /// Each add_ method on the provider sets exactly one of these five fields on a fresh
        /// helper. So a helper forwards only one kind of event, and its other four methods return
        /// without effect.
        /// </summary>
        public ItcControlEvents_OnLogErrorEventHandler m_OnLogErrorDelegate;
        public ItcControlEvents_OnLogMessageEventHandler m_OnLogMessageDelegate;
        public ItcControlEvents_OnUnexpectedWindowEventHandler m_OnUnexpectedWindowDelegate;
        public ItcControlEvents_OnValidateEventHandler m_OnValidateDelegate;
        public ItcControlEvents_OnStopTestEventHandler m_OnStopTestDelegate;
        /// <summary>
        /// The cookie returned by Advise for this helper. The provider passes it to Unadvise when
        /// the subscription is removed or released, so it must stay paired with this helper.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// The argument arrives from COM as a VARIANT marshalled to object, and it is passed on
        /// unchanged to the handler.
        /// </summary>
        public void OnLogError(object a)
        {
            if (m_OnLogErrorDelegate != null)
            {
                m_OnLogErrorDelegate.Invoke(a);
                return;
            }
        }

        public void OnLogMessage(object a)
        {
            if (m_OnLogMessageDelegate != null)
            {
                m_OnLogMessageDelegate.Invoke(a);
                return;
            }
        }

        /// <summary>
        /// This two-argument event passes both values through in the order the control supplied
        /// them.
        /// </summary>
        public void OnUnexpectedWindow(object a, object b)
        {
            if (m_OnUnexpectedWindowDelegate != null)
            {
                m_OnUnexpectedWindowDelegate.Invoke(a, b);
                return;
            }
        }

        public void OnValidate(object a, object b)
        {
            if (m_OnValidateDelegate != null)
            {
                m_OnValidateDelegate.Invoke(a, b);
                return;
            }
        }

        /// <summary>
        /// This event carries no arguments, so the relay only checks whether a handler is present.
        /// </summary>
        public void OnStopTest()
        {
            if (m_OnStopTestDelegate != null)
            {
                m_OnStopTestDelegate.Invoke();
                return;
            }
        }

        /// <summary>
        /// Internal, so only code in this assembly can create a sink. The explicit assignments
        /// equal the field defaults, so a new helper has no handler and cookie 0 until the provider
        /// sets them after Advise.
        /// </summary>
        internal ItcControlEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_OnLogErrorDelegate = null;
            this.m_OnLogMessageDelegate = null;
            this.m_OnUnexpectedWindowDelegate = null;
            this.m_OnValidateDelegate = null;
            this.m_OnStopTestDelegate = null;
        }
    }

    internal sealed partial class ItcControlEvents_EventProvider : ItcControlEvents_Event, IDisposable
    {
        /// <summary>
        /// Supplied by the constructor and kept for the provider's lifetime. Init queries it each
        /// time the connection point has to be found again.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Null before the first subscription and again after the last one is removed or Release
        /// runs. The add_ methods test this field to decide whether Init is needed.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Advised helpers in subscription order. It is created alongside the connection point and
        /// set to null together with it, so both are either present or absent.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Builds the event interface ID from the byte array and asks the container for that
        /// connection point. It also starts an empty helper list, discarding nothing because the
        /// list is null whenever the connection point is. An exception from FindConnectionPoint
        /// propagates to the subscribing caller.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            System.Guid g = new System.Guid(new byte[] { 0x24, 0x39, 0xa8, 0x0f, 0x81, 0x5c, 0xe8, 0x44, 0x9D, 0x0B, 0xA7, 0x01, 0x0E, 0xF2, 0xB2, 0x1A });
            this.m_ConnectionPointContainer.FindConnectionPoint(ref g,  out pCP);
            this.m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint) pCP;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Runs under the provider's lock so it cannot interleave with the remove methods or
        /// Release. Advise is called before the helper is recorded, so if Advise throws, the helper
        /// is never added to the list. Adding the same handler twice creates two helpers with two
        /// cookies, and the event is then delivered to it twice.
        /// </summary>
        public void add_OnLogError(ItcControlEvents_OnLogErrorEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    Init();
                ItcControlEvents_SinkHelper helper = new ItcControlEvents_SinkHelper();
                int pdwCookie;
                this.m_ConnectionPoint.Advise(helper,  out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnLogErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Scans for the first helper whose log-error delegate Equals the handler, then drops it
        /// from the list and unadvises its cookie. cnt is the count taken before RemoveAt, so cnt
        /// &lt;= 1 means the list has just become empty. In that case the connection point is
        /// released and both fields are nulled. Example: with two helpers, removing one leaves cnt
        /// at 2 and keeps the connection; removing the other gives cnt 1 and releases it. An
        /// unmatched handler, or a list that is already null, changes nothing.
        /// </summary>
        public void remove_OnLogError(ItcControlEvents_OnLogErrorEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cnt = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        ItcControlEvents_SinkHelper helper = (ItcControlEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnLogErrorDelegate != null) && helper.m_OnLogErrorDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same pattern as add_OnLogError: lazy Init, a new helper per call, and the cookie stored
        /// before the helper joins the list.
        /// </summary>
        public void add_OnLogMessage(ItcControlEvents_OnLogMessageEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    Init();
                ItcControlEvents_SinkHelper helper = new ItcControlEvents_SinkHelper();
                int pdwCookie;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnLogMessageDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Matches on the log-message delegate only, so a helper subscribed for another event is
        /// never removed here even if it holds the same delegate instance.
        /// </summary>
        public void remove_OnLogMessage(ItcControlEvents_OnLogMessageEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cnt = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        ItcControlEvents_SinkHelper helper = (ItcControlEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnLogMessageDelegate != null) && helper.m_OnLogMessageDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Each call advises its own helper, so this event's subscriptions each cost one connection
        /// on the control.
        /// </summary>
        public void add_OnUnexpectedWindow(ItcControlEvents_OnUnexpectedWindowEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    Init();
                ItcControlEvents_SinkHelper helper = new ItcControlEvents_SinkHelper();
                int pdwCookie;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnUnexpectedWindowDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// Removes only the first matching helper. A handler that was added twice needs two
        /// removals before both cookies are unadvised.
        /// </summary>
        public void remove_OnUnexpectedWindow(ItcControlEvents_OnUnexpectedWindowEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cnt = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        ItcControlEvents_SinkHelper helper = (ItcControlEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnUnexpectedWindowDelegate != null) && helper.m_OnUnexpectedWindowDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The lock makes the null check on the connection point and the call to Init a single
        /// step, so two concurrent first subscriptions share one lookup.
        /// </summary>
        public void add_OnValidate(ItcControlEvents_OnValidateEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    Init();
                ItcControlEvents_SinkHelper helper = new ItcControlEvents_SinkHelper();
                int pdwCookie;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnValidateDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// The release decision counts helpers of every event type, so the connection point
        /// survives while any other event still has a subscriber.
        /// </summary>
        public void remove_OnValidate(ItcControlEvents_OnValidateEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cnt = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        ItcControlEvents_SinkHelper helper = (ItcControlEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnValidateDelegate != null) && helper.m_OnValidateDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The handler takes no arguments, but it is stored and advised exactly as the other events
        /// are.
        /// </summary>
        public void add_OnStopTest(ItcControlEvents_OnStopTestEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    Init();
                ItcControlEvents_SinkHelper helper = new ItcControlEvents_SinkHelper();
                int pdwCookie;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_OnStopTestDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }

        /// <summary>
        /// After this removal releases the connection point, a later add_OnStopTest runs Init again
        /// and gets a fresh list.
        /// </summary>
        public void remove_OnStopTest(ItcControlEvents_OnStopTestEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cnt = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        ItcControlEvents_SinkHelper helper = (ItcControlEvents_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnStopTestDelegate != null) && helper.m_OnStopTestDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The cast queries the object for IConnectionPointContainer, and it throws
        /// InvalidCastException if the object does not implement it. No connection is made until
        /// the first subscription.
        /// </summary>
        public ItcControlEvents_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer) container;
        }

        /// <summary>
        /// Release unadvises all remaining helpers. Suppressing finalization afterwards stops the
        /// finalizer from running Release again, although a second call would find a null
        /// connection point and do nothing.
        /// </summary>
        public void Dispose()
        {
            this.Release();
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Ensures helpers are unadvised and the connection point is released for a provider that
        /// was never disposed.
        /// </summary>
        ~ItcControlEvents_EventProvider()
        {
            this.Release();
        }

        /// <summary>
        /// Unadvises every helper and releases the connection point; a failure on the way is
        /// ignored, as a finalizer must not throw.
        /// </summary>
        private void Release()
        {
            lock (this)
            {
                try
                {
                    // Because of this null check, calling Release a second time, or after the last
                    // helper was removed, does nothing.
                    if (this.m_ConnectionPoint != null)
                    {
                        // Every cookie is unadvised before the connection point itself is
                        // released. Any exception here skips the nulling below and is swallowed by
                        // the catch.
                        foreach (ItcControlEvents_SinkHelper helper in this.m_aEventSinkHelpers)
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                        this.m_ConnectionPoint = null;
                        this.m_aEventSinkHelpers = null;
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Explicit interface events: += and -= on ItcControlEvents_Event route to the add_ and
        /// remove_ methods above, which keep one helper per subscription.
        /// </summary>
        event ItcControlEvents_OnLogErrorEventHandler ItcControlEvents_Event.OnLogError { add { add_OnLogError(value); } remove { remove_OnLogError(value); } }
        event ItcControlEvents_OnLogMessageEventHandler ItcControlEvents_Event.OnLogMessage { add { add_OnLogMessage(value); } remove { remove_OnLogMessage(value); } }
        event ItcControlEvents_OnUnexpectedWindowEventHandler ItcControlEvents_Event.OnUnexpectedWindow { add { add_OnUnexpectedWindow(value); } remove { remove_OnUnexpectedWindow(value); } }
        event ItcControlEvents_OnValidateEventHandler ItcControlEvents_Event.OnValidate { add { add_OnValidate(value); } remove { remove_OnValidate(value); } }
        event ItcControlEvents_OnStopTestEventHandler ItcControlEvents_Event.OnStopTest { add { add_OnStopTest(value); } remove { remove_OnStopTest(value); } }
    }

    /// <summary>
    /// The creatable COM class. Its methods and events have no managed body and are dispatched by
    /// the runtime to the COM object. ComSourceInterfaces names ItcControlEvents as the interface
    /// the control raises its events through.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl), Guid("2A182B07-30B9-4221-9F8A-6DA1CA5DC1AF"), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("EventControl.ItcControlEvents\0\0")]
    public class EventControlClass : ItcEventControl, EventControl, ItcControlEvents_Event
    {
        /// <summary>
        /// DispIds 1 and 2 take a VARIANT argument. 0x100 and 0x101 take none, matching the
        /// ItcEventControl declarations.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        public virtual extern void AttachTo([In, MarshalAs(UnmanagedType.Struct)] object Dispatch);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern void DetachFrom([In, MarshalAs(UnmanagedType.Struct)] object Dispatch);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x100)]
        public virtual extern void AttachToTestComplete();
        [DispId(0x101), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void DetachFromTestComplete();

        /// <summary>
        /// Runtime-implemented events. Subscriptions reach the event provider through
        /// ItcControlEvents_Event.
        /// </summary>
        public virtual extern event ItcControlEvents_OnLogErrorEventHandler OnLogError;
        public virtual extern event ItcControlEvents_OnLogMessageEventHandler OnLogMessage;
        public virtual extern event ItcControlEvents_OnUnexpectedWindowEventHandler OnUnexpectedWindow;
        public virtual extern event ItcControlEvents_OnValidateEventHandler OnValidate;
        public virtual extern event ItcControlEvents_OnStopTestEventHandler OnStopTest;
    }

    /// <summary>
    /// The event interface of the control; its IID is the one the event provider looks up.
    /// </summary>
    [ComImport, Guid("0FA83924-5C81-44E8-9D0B-A7010EF2B21A"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ItcControlEvents
    {
        /// <summary>
        /// The control invokes these by DispId through IDispatch. ItcControlEvents_SinkHelper
        /// implements this interface, so ids 1 to 5 reach its matching methods.
        /// </summary>
        [DispId(1)]
        void OnLogError([In, MarshalAs(UnmanagedType.Struct)] object a);
        [DispId(2)]
        void OnLogMessage([In, MarshalAs(UnmanagedType.Struct)] object a);
        [DispId(3)]
        void OnUnexpectedWindow([In, MarshalAs(UnmanagedType.Struct)] object a, [In, MarshalAs(UnmanagedType.Struct)] object b);
        [DispId(4)]
        void OnValidate([In, MarshalAs(UnmanagedType.Struct)] object a, [In, MarshalAs(UnmanagedType.Struct)] object b);
        [DispId(5)]
        void OnStopTest();
    }

    /// <summary>
    /// ComEventInterface pairs the source interface with the provider type. The runtime creates one
    /// provider per COM object and passes that object to the provider constructor as the container.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(ItcControlEvents), typeof(ItcControlEvents_EventProvider))]
    public interface ItcControlEvents_Event
    {
        event ItcControlEvents_OnLogErrorEventHandler OnLogError;
        event ItcControlEvents_OnLogMessageEventHandler OnLogMessage;
        event ItcControlEvents_OnUnexpectedWindowEventHandler OnUnexpectedWindow;
        event ItcControlEvents_OnValidateEventHandler OnValidate;
        event ItcControlEvents_OnStopTestEventHandler OnStopTest;
    }

    /// <summary>
    /// The coclass interface: the control's methods and its events.
    /// </summary>
    [ComImport, Guid("A0BFFAFA-B4DE-4AF5-AC2C-EA8200D9AA20"), CoClass(typeof(EventControlClass))]
    public interface EventControl : ItcEventControl, ItcControlEvents_Event
    {
    }

    /// <summary>
    /// Each delegate has the same parameter list as its ItcControlEvents method, so the sink can
    /// forward arguments one to one.
    /// </summary>
    [ComVisible(false)]
    public delegate void ItcControlEvents_OnLogErrorEventHandler(object a);
    [ComVisible(false)]
    public delegate void ItcControlEvents_OnLogMessageEventHandler(object a);
    [ComVisible(false)]
    public delegate void ItcControlEvents_OnUnexpectedWindowEventHandler(object a, object b);
    [ComVisible(false)]
    public delegate void ItcControlEvents_OnValidateEventHandler(object a, object b);

    [ComVisible(false)]
    public delegate void ItcControlEvents_OnStopTestEventHandler();

    /// <summary>
    /// The dual method interface. Its GUID matches the one on the EventControl coclass interface,
    /// which inherits from it.
    /// </summary>
    [ComImport, Guid("A0BFFAFA-B4DE-4AF5-AC2C-EA8200D9AA20"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface ItcEventControl
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AttachTo([In, MarshalAs(UnmanagedType.Struct)] object Dispatch);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void DetachFrom([In, MarshalAs(UnmanagedType.Struct)] object Dispatch);
        [DispId(0x100), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AttachToTestComplete();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x101)]
        void DetachFromTestComplete();
    }
}
