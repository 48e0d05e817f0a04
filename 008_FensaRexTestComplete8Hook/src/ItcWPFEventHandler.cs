using System;
using System.Runtime.InteropServices;
using System.Security;

namespace FensaRex.TestComplete8.Hook
{
	/// <summary>
	/// User must implement this interface if they need to subscribe to a WPF element event
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[ComImport]
	[Guid("7D05D350-2967-47d4-9934-84EA82B45249")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface ItcWPFEventHandler
	{
		/// <summary>
		/// Called whenever a subscribed routed event is fired by a WPF element
		/// </summary>
		/// <param name="sender">The object where the routed event handler is attached</param>
		/// <param name="args">The event data for the routed event that occurred</param>
		void OnRoutedEvent([MarshalAs(UnmanagedType.Interface)] object Sender,
			[MarshalAs(UnmanagedType.Interface)] object EventArgs);

        /// <summary>
        /// Called whenever a subscribed direct event has been fired.
        /// </summary>
        /// <param name="sender">The object where the direct event handler has been attached.</param>
        /// <param name="args">The event data for the event that occurred.</param>
        /// <param name="eventID">Specifies the event internal ID as it is used.</param>
        void OnDirectEvent([MarshalAs(UnmanagedType.Interface)] object Sender,
            [MarshalAs(UnmanagedType.Interface)] object EventArgs,
            int DirectEventID);
	}
}
