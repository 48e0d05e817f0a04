using System;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of DateEdit events.
	/// </summary>
    public class DateEditRecordingProvider : PopupBaseEditRecordingProvider
    {
		/// <summary>
		/// Initializes an instance of the DateEditRecordingProvider class using
		/// the RegisterEvent method defined in the EventHandlersList class.
		/// </summary>
		public DateEditRecordingProvider() : base()
		{
            // Added after the base registrations, so the popup events are attached as well.
            RegisterEvent("DateTimeChanged", new EventHandler(OnDateTimeChanged));
		}

		/// <summary>
		/// Called when the DateTimeChanged event is fired. 
        /// </summary>
        /// <param name="sender">the sender control.</param>
        /// <param name="e">the event arguments.</param>
        public void OnDateTimeChanged(object sender, EventArgs e)
		{
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressDateEdit_DateTimeChangedEvent);
            // The value is read from the control at event time and recorded boxed as returned.
            System.Reflection.PropertyInfo property = GetControl().GetType().GetProperty("DateTime");
            object datetimeValue = property.GetValue(GetControl(), null);
			// Set the parameters
            eventObject.SetData(DevExpressControlsConsts.TP_DevExpressDateEdit_Date, datetimeValue);
            // Record it in TestComplete.
            RecordEvent(eventObject);
		}
    }
}
