using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Reflection.Emit;
using System.Security;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Controls;
using System.Windows.Automation;
using System.Windows.Automation.Peers;

namespace FensaRex.TestComplete8.Hook
{
	/// <summary>
	/// Helper .NET class that provides an ability to subscribe a script code to an event of a WPF element.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[ComVisible(true)]
	[Guid("8CF0389B-1BA2-44dd-8AF7-9810B93B0CE9")]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class WPFEventHandlingHelper
	{
		#region Public methods

		/// <summary>
		/// Initializes the WPFEventHandlingHelper instance.
		/// </summary>
		/// <param name="TCRoutedEventHandler">
		/// The script object whose 'OnRoutedEvent' method will be called when TestComplete gets notified that
		/// a WPF element has fired the subscribed event.
		/// </param>
		public void Initialize(
			[MarshalAs(UnmanagedType.Interface)]
			object TCRoutedEventHandler)
		{
			// Store the script object whose 'OnRoutedEvent' method will be notified on an event
			_TCRoutedEventHandler = (ItcWPFEventHandler)TCRoutedEventHandler;

			// Create a delegate to EventHandlerProcedure() which we will subscribe to the WPF event
			_delegate = Delegate.CreateDelegate(typeof(RoutedEventHandler), this,
				GetType().GetMethod("EventHandlerProcedure"));
			// The same delegate instance is reused for every subscription, so RemoveHandler can
			// match the one AddHandler stored; a new delegate per call would leave handlers
			// attached.
			Trace.Assert(_delegate != null);
		}

		/// <summary>
		/// Releases what the WPFEventHandlingHelper instance is holding
		/// </summary>
		public void Dispose()
		{
			// Safe to call more than once: the reference is cleared after release, so a second
			// call does nothing.
			if (_TCRoutedEventHandler != null)
			{
				// Drops the runtime callable wrapper's reference to the script object at once,
				// rather than waiting for garbage collection.
				Marshal.ReleaseComObject(_TCRoutedEventHandler);
				_TCRoutedEventHandler = null;
			}
		}

		/// <summary>
		/// Notifies the script object whenever a subscribed event is fired by a WPF element.
		/// </summary>
		/// <param name="sender">The object where the routed event handler is attached.</param>
		/// <param name="args">The event data for the routed event that occurred.</param>
		public void EventHandlerProcedure(object sender, System.Windows.RoutedEventArgs args)
		{
			// Runs on the element's UI thread; fails with a NullReferenceException if an event is
			// still attached after Dispose.
			_TCRoutedEventHandler.OnRoutedEvent(sender, args);
		}

		/// <summary>
		/// Subscribes the script to a routed event fired by a WPF element.
		/// </summary>
		/// <param name="uiElement">
		/// Specifies the object to subscribe to. Must support the UIElement's
		/// AddHandler() and RemoveHandler() methods.
		/// </param>
		/// <param name="eventField">
		/// FieldInfo obtained for the event to subscribe to.
		/// This parameter can be obtained using the RoutedEventNamesProvider.GetEventFieldInfo() method.
		/// </param>
		/// <param name="handledEventsToo">Specifies whether events already marked handled should still invoke the handler.</param>
		/// <remarks>
		/// To unsubscribe from the event and release all resources allocated by the script for the event
		/// subscription, use the UnsubscribeFromRoutedEvent() method.
		/// </remarks>
		public void SubscribeToRoutedEvent(
			[MarshalAs(UnmanagedType.Interface)]
			object uiElement,
			FieldInfo eventField,
			bool handledEventsToo)
		{
			Trace.Assert(_delegate != null);
			// The caller must pass a UIElement; the cast below throws InvalidCastException for
			// anything else.
			Trace.Assert(uiElement is System.Windows.UIElement);

			//
			// WPF requires that WPF objects are accessed from the thread that created them.
			// Use the UIElement's AddHandler/RemoveHandler methods if the controlled thread
			// is active.
			// Always use the Dispatcher if the controlled thread is not active, this will return
			// an error if the controlled application has stopped or has exited.
			//
			UIElement uie = (UIElement)uiElement;
			// CheckAccess is true only on the thread owning the element's Dispatcher; any other
			// thread must marshal the call onto it.
			if (uie.CheckAccess())
			{
				// Subscribe to the event
				uie.AddHandler((RoutedEvent)eventField.GetValue(null), _delegate, handledEventsToo);
			}
			else
			{
				// Invokes the AddHandler method
				WPFInvoker.CallMethod(uie, "AddHandler",
					new object[] { eventField.GetValue(null), _delegate, handledEventsToo },
					System.Windows.Threading.DispatcherPriority.Normal);
			}
		}

		/// <summary>
		/// Unsubscribes the script from an event.
		/// </summary>
		/// <param name="uiElement">Specifies the object to unsubscribe from.</param>
		/// <param name="eventField">
		/// FieldInfo obtained for the event to unsubscribe from.
		/// This parameter can be obtained using the RoutedEventNamesProvider.GetEventFieldInfo() method.
		/// </param>
		/// <remarks>
		///  To subscribe to the event and activate the script, use the SubscribeToRoutedEvent() method.
		/// </remarks>
		public void UnsubscribeFromRoutedEvent(
			[MarshalAs(UnmanagedType.Interface)]
			object uiElement,
			FieldInfo eventField)
		{
			// Initialize must run first, since RemoveHandler matches on this exact delegate
			// instance.
			Trace.Assert(_delegate != null);
			Trace.Assert(uiElement is System.Windows.UIElement);

			//
			// WPF requires that WPF objects are accessed from the thread that created them.
			// Use the UIElement's AddHandler/RemoveHandler methods if the controlled thread
			// is active.
			// Always use the Dispatcher if the controlled thread is not active, this will return
			// an error if the controlled application has stopped or has exited.
			//
			UIElement uie = (UIElement)uiElement;
			// Same thread rule as subscribing; calling RemoveHandler from a foreign thread would
			// throw.
			if (uie.CheckAccess())
			{
				// Unsubscribe from the event
				uie.RemoveHandler((RoutedEvent)eventField.GetValue(null), _delegate);
			}
			else
			{
				// Invokes the RemoveHandler method
				WPFInvoker.CallMethod(uie, "RemoveHandler",
					new object[] { eventField.GetValue(null), _delegate },
					System.Windows.Threading.DispatcherPriority.Normal);
			}
		}

		/// <summary>
		/// Helper method that provides an ability to compare two events
		/// </summary>
		public bool AreEqualEvents(FieldInfo event1Field,
			[MarshalAs(UnmanagedType.Interface)] object event2)
		{
            // RoutedEvent objects are registered once per event, so reference identity is enough
            // to compare them.
            return object.ReferenceEquals(event1Field.GetValue(null), event2);
		}

        /// <summary>
        /// Notifies the script object whenever a direct event has been fired.
        /// </summary>
        /// <param name="sender">The object where the direct event handler has been attached.</param>
        /// <param name="args">The event data for the event that occurred.</param>
        /// <param name="eventID">Specifies the event internal ID as it is used in the TCRoutedEventHandler object.</param>
        internal void DispatchDirectEvent(object sender, EventArgs args, int eventID)
        {
            // Fails with a NullReferenceException if an event is still attached after Dispose.
            _TCRoutedEventHandler.OnDirectEvent(sender, args, eventID);
        }

        /// <summary>
        /// Used to register direct events which scripts can subscribe to.
        /// It has to be called before the SubscribeToDirectEvent subroutine or the
        /// function can be used.
        /// </summary>
        /// <param name="controlType">The WPF control which provides the event.</param>
        /// <param name="eventName">The region-relative event name.</param>
        /// <param name="eventID">Specifies the event internal ID as it is used in the
        /// TCRoutedEventHandler object.</param>
        public void RegisterDirectEvent(Type controlType, string eventName, int eventID)
        {
            // The event ID is the key: a second registration with an ID already present is
            // ignored, even if its type or name differs.
            foreach (DirectEventListener listener in _directEventListeners)
            {
                if (listener.EventID == eventID)
                    return;
            }
            // A missing add_/remove_ accessor is not reported here; it only fails later, when
            // subscribing or unsubscribing.
            _directEventListeners.Add(new DirectEventListener(this, eventID,
                controlType, eventName));
        }

        /// <summary>
        /// Subscribes to a direct event.
        /// </summary>
        /// <param name="control">The control which provides the event.</param>
        /// <param name="eventID">The event</param>
        public void SubscribeToDirectEvent(
              [MarshalAs(UnmanagedType.Interface)] object control,
              int eventID)
        {
            // An ID that was never registered is ignored without error.
            foreach (DirectEventListener listener in _directEventListeners)
            {
                if (listener.EventID == eventID)
                {
                    // Only the first listener with this ID is used; registration keeps IDs unique.
                    listener.SubscribeToControlEvent(control);
                    break;
                }
            }
        }

        /// <summary>
        /// Unsubscribes from a direct event.
        /// </summary>
        /// <param name="control">The control object.</param>
        /// <param name="eventID">Event id.</param>
        public void UnsubscribeFromDirectEvent(
              [MarshalAs(UnmanagedType.Interface)] object control,
              int eventID)
        {
            // An ID that was never registered is ignored without error.
            foreach (DirectEventListener listener in _directEventListeners)
            {
                if (listener.EventID == eventID)
                {
                    listener.UnsubscribeFromControlEvent(control);
                    break;
                }
            }
        }

        /// <summary>
        /// The DirectEventListener class. Used internally.
        /// </summary>
        private class DirectEventListener
        {
            /// <summary>
            /// Constructor.
            /// </summary>
            public DirectEventListener(WPFEventHandlingHelper owner,
                int eventID, Type controlType, string eventName)
            {
                _owner = owner;
                _eventID = eventID;
                // Event accessors compile to add_<name> and remove_<name> methods, so "Click"
                // resolves to add_Click.
                string methodName = "add_" + eventName;
                // DeclaredOnly means the event must be declared on controlType itself, not
                // inherited from a base class; otherwise this yields null.
                _addMethod = controlType.GetMethod(methodName,
                    BindingFlags.Public | BindingFlags.NonPublic |
                    BindingFlags.Instance | BindingFlags.InvokeMethod |
                    BindingFlags.DeclaredOnly);
                methodName = "remove_" + eventName;
                _removeMethod = controlType.GetMethod(methodName,
                    BindingFlags.Public | BindingFlags.NonPublic |
                    BindingFlags.Instance | BindingFlags.InvokeMethod |
                    BindingFlags.DeclaredOnly);
            }
            /// <summary>
            /// The event ID.
            /// </summary>
            public int EventID
            {
                get { return _eventID; }
            }

            /// <summary>
            /// Subscribes to a control event.
            /// </summary>
            /// <param name="control">The control object.</param>
            public void SubscribeToControlEvent(object control)
            {
                // The accessor receives a plain EventHandler, so events whose delegate type
                // differs make Invoke throw ArgumentException.
                _addMethod.Invoke(control, new object[] { new EventHandler(DirectEventHandler) });
            }

            /// <summary>
            /// Unsubscribes from a control event.
            /// </summary>
            /// <param name="control">The control object.</param>
            public void UnsubscribeFromControlEvent(object control)
            {
                // Removal works with a fresh delegate because delegates with the same target and
                // method compare equal.
                _removeMethod.Invoke(control, new object[] { new EventHandler(DirectEventHandler) });
            }

            /// <summary>
            /// Direct event handler.
            /// </summary>
            /// <param name="sender">The object where the direct event handler has been attached.</param>
            /// <param name="args">The event data for the event that occurred.</param>
            private void DirectEventHandler(object sender, EventArgs args)
            {
                // The ID tells the single script handler which registered event fired.
                _owner.DispatchDirectEvent(sender, args, _eventID);
            }

            // Data members
            private WPFEventHandlingHelper _owner;
            private int _eventID;
            private MethodInfo _addMethod;
            private MethodInfo _removeMethod;
        }

		#endregion

		#region Private methods and variables

		private ItcWPFEventHandler _TCRoutedEventHandler;
        /// <summary>
        /// Listeners are never removed, so registrations last as long as this helper.
        /// </summary>
        private List<DirectEventListener> _directEventListeners =
            new List<DirectEventListener>();
		private Delegate _delegate;

		#endregion
	}
}
