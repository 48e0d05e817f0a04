using System;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of TimeEdit events.
	/// </summary>
    public class TimeEditRecordingProvider : BaseControlRecordingProvider
    {
		/// <summary>
		/// Initializes an instance of the TimeEditRecordingProvider class using
		/// the RegisterEvent method defined in the EventHandlersList class.
		/// </summary>
        public TimeEditRecordingProvider()
            : base()
        {
            RegisterEvent("EditValueChanged", new EventHandler(OnEditValueChanged));
        }

		/// <summary>
		/// Called when the EditValueChanged event is fired. 
		/// </summary>
		/// <param name="sender">the sender control.</param>
		/// <param name="e">the event arguments.</param>
		public void OnEditValueChanged(object sender, EventArgs e)
		{
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressTimeEdit_EditValueChangedEvent);
            // Reads the Time property of the stored control at event time.
            System.Reflection.PropertyInfo property = GetControl().GetType().GetProperty("Time");
            object timeValue = property.GetValue(GetControl(), null);
            // Set the parameters
            eventObject.SetData(DevExpressControlsConsts.TP_DevExpressTimeEdit_Time, timeValue);
            // Record it in TestComplete.
            RecordEvent(eventObject);
		}
    }
}
