/*
 * Hosts an ActiveX control in Windows Forms and turns its COM events into .NET events. AxHost
 * creates the control from the class id, then calls AttachInterfaces, which stores the control's
 * interface in ocx, and CreateSink, which connects an AxEventControlEventMulticaster to the
 * control's ItcControlEvents connection point. When the control fires an event, the multicaster
 * wraps the raw arguments in one of the small argument classes and calls the matching internal
 * Raise method, which invokes subscribers with the control as sender. The four public attach and
 * detach methods forward straight to ocx and need AttachInterfaces to have succeeded first.
 */
namespace AxEventControl
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Runtime.InteropServices;


    /// <summary>
    /// The same class id is passed to the base constructor; the two must name the same control.
    /// </summary>
    [System.Windows.Forms.AxHost.ClsidAttribute("{2a182b07-30b9-4221-9f8a-6da1ca5dc1af}")]
    [System.ComponentModel.DesignTimeVisible(true)]
    public  class AxEventControl : System.Windows.Forms.AxHost
    {
        /// <summary>
        /// Typed interface of the running control, set by AttachInterfaces; it stays null until
        /// then or if the cast fails, and each forwarding method checks it.
        /// </summary>
        private EventControl.ItcEventControl ocx;
        /// <summary>
        /// Holds the sink object passed to the connection point in CreateSink.
        /// </summary>
        private AxEventControlEventMulticaster eventMulticaster;
        /// <summary>
        /// Connection handle made in CreateSink and closed in DetachSink; if CreateSink failed it
        /// is null, and the exception that Disconnect then raises is caught.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        public AxEventControl() : 
                base("2a182b07-30b9-4221-9f8a-6da1ca5dc1af")
        {
        }
        
        public event ItcControlEvents_OnLogErrorEventHandler OnLogError;
        
        public event ItcControlEvents_OnLogMessageEventHandler OnLogMessage;
        
        public event ItcControlEvents_OnUnexpectedWindowEventHandler OnUnexpectedWindow;
        
        public event ItcControlEvents_OnValidateEventHandler OnValidate;
        
        /// <summary>
        /// Unlike the other four events, OnStopTest carries no data, so it uses the plain
        /// EventHandler with an empty EventArgs.
        /// </summary>
        public event System.EventHandler OnStopTest;
        
        public virtual  void AttachTo(object dispatch)
        {
            // Calls made before AxHost has attached the interface fail with
            // InvalidActiveXStateException naming this method, rather than with a
            // NullReferenceException.
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AttachTo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The argument is passed to the COM control unchanged.
            ocx.AttachTo(dispatch);
        }
        
        public virtual  void DetachFrom(object dispatch)
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DetachFrom", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.DetachFrom(dispatch);
        }

        /// <summary>
        /// Same guard-then-forward pattern as AttachTo, with no argument.
        /// </summary>
        public virtual  void AttachToTestComplete()
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AttachToTestComplete", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.AttachToTestComplete();
        }
        
        public virtual  void DetachFromTestComplete()
        {
            if ((ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DetachFromTestComplete", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.DetachFromTestComplete();
        }
        
        /// <summary>
        /// Registers with ocx, so it depends on AttachInterfaces having run first. Any exception
        /// while connecting is caught and dropped, leaving the control usable but with none of its
        /// events reaching subscribers.
        /// </summary>
        protected override  void CreateSink()
        {
            try
            {
                eventMulticaster = new AxEventControlEventMulticaster(this);
                // The interface type picks which connection point of the control the multicaster
                // joins; the multicaster implements ItcControlEvents for this reason.
                cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(EventControl.ItcControlEvents));
            }
            catch (System.Exception )
            {
            }
        }
        
        protected override  void DetachSink()
        {
            try
            {
                cookie.Disconnect();
            }
            catch (System.Exception )
            {
            }
        }
        
        protected override  void AttachInterfaces()
        {
            try
            {
                // GetOcx returns the underlying COM object; if it lacks ItcEventControl the cast
                // throws, the catch ignores it, and ocx stays null.
                ocx = ((EventControl.ItcEventControl)(this.GetOcx()));
            }
            catch (System.Exception )
            {
            }
        }

        /// <summary>
        /// Each Raise method follows one pattern: with no subscribers nothing happens, otherwise
        /// every handler runs in turn on the thread that delivered the COM callback.
        /// </summary>
        internal void RaiseOnOnLogError(object sender, ItcControlEvents_OnLogErrorEvent e)
        {
            if((OnLogError != null))
            {
                OnLogError(sender, e);
            }
        }

        internal void RaiseOnOnLogMessage(object sender, ItcControlEvents_OnLogMessageEvent e)
        {
            if((OnLogMessage != null))
            {
                OnLogMessage(sender, e);
            }
        }

        internal void RaiseOnOnUnexpectedWindow(object sender, ItcControlEvents_OnUnexpectedWindowEvent e)
        {
            if((OnUnexpectedWindow != null))
            {
                OnUnexpectedWindow(sender, e);
            }
        }
        
        internal void RaiseOnOnValidate(object sender, ItcControlEvents_OnValidateEvent e)
        {
            if((OnValidate != null))
            {
                OnValidate(sender, e);
            }
        }

        internal void RaiseOnOnStopTest(object sender, System.EventArgs e)
        {
            if((OnStopTest != null))
            {
                OnStopTest(sender, e);
            }
        }
    }

    /// <summary>
    /// Handler signatures for the four events that carry data; each receives the control as sender
    /// and one of the argument classes below.
    /// </summary>
    public delegate void ItcControlEvents_OnLogErrorEventHandler(object sender, ItcControlEvents_OnLogErrorEvent e);
    public delegate void ItcControlEvents_OnLogMessageEventHandler(object sender, ItcControlEvents_OnLogMessageEvent e);
    public delegate void ItcControlEvents_OnUnexpectedWindowEventHandler(object sender, ItcControlEvents_OnUnexpectedWindowEvent e);
    public delegate void ItcControlEvents_OnValidateEventHandler(object sender, ItcControlEvents_OnValidateEvent e);

    /// <summary>
    /// The argument classes keep the COM values exactly as the control passed them, as untyped
    /// objects in public fields; they do not derive from EventArgs.
    /// </summary>
    public class ItcControlEvents_OnLogErrorEvent
    {
        public object logParams;

        public ItcControlEvents_OnLogErrorEvent(object logParams)
        {
            this.logParams = logParams;
        }
    }

    public class ItcControlEvents_OnLogMessageEvent
    {
        public object logParams;

        public ItcControlEvents_OnLogMessageEvent(object logParams)
        {
            this.logParams = logParams;
        }
    }

    public class ItcControlEvents_OnUnexpectedWindowEvent
    {
        public object window;
        public object logParams;

        public ItcControlEvents_OnUnexpectedWindowEvent(object window, object logParams)
        {
            this.window = window;
            this.logParams = logParams;
        }
    }

    public class ItcControlEvents_OnValidateEvent
    {
        public object obj;
        public object vParams;

        public ItcControlEvents_OnValidateEvent(object obj, object vParams)
        {
            this.obj = obj;
            this.vParams = vParams;
        }
    }

    /// <summary>
    /// ClassInterfaceType.None stops COM from seeing a generated class interface, so the control
    /// reaches this object only through ItcControlEvents.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public  class AxEventControlEventMulticaster : EventControl.ItcControlEvents
    {
        /// <summary>
        /// The wrapper whose events are raised; every callback passes it as sender, so subscribers
        /// never see the multicaster itself.
        /// </summary>
        private AxEventControl parent;

        public AxEventControlEventMulticaster(AxEventControl parent)
        {
            this.parent = parent;
        }
        
        /// <summary>
        /// Called by the control through the connection point; wraps logParams and hands the event
        /// to the wrapper.
        /// </summary>
        public virtual  void OnLogError(object logParams){
            ItcControlEvents_OnLogErrorEvent e = new ItcControlEvents_OnLogErrorEvent(logParams);
            parent.RaiseOnOnLogError(parent, e);
        }

        public virtual  void OnLogMessage(object logParams){
            ItcControlEvents_OnLogMessageEvent e = new ItcControlEvents_OnLogMessageEvent(logParams);
            parent.RaiseOnOnLogMessage(parent, e);
        }

        public virtual  void OnUnexpectedWindow(object window, object logParams){
            ItcControlEvents_OnUnexpectedWindowEvent e = new ItcControlEvents_OnUnexpectedWindowEvent(window, logParams);
            parent.RaiseOnOnUnexpectedWindow(parent, e);
        }

        public virtual  void OnValidate(object obj, object vParams){
            ItcControlEvents_OnValidateEvent e = new ItcControlEvents_OnValidateEvent(obj, vParams);
            parent.RaiseOnOnValidate(parent, e);
        }
        
        /// <summary>
        /// The COM event has no parameters, so a fresh empty EventArgs is passed.
        /// </summary>
        public virtual  void OnStopTest(){
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnStopTest(parent, e);
        }
    }
}
