using System;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of SpinEdit events.
	/// </summary>
    public class SpinEditRecordingProvider : BaseControlRecordingProvider
    {
		/// <summary>
		/// Initializes an instance of the SpinEditRecordingProvider class using
		/// the RegisterEvent method defined in the EventHandlersList class.
		/// </summary>
		public SpinEditRecordingProvider() : base()
		{
			RegisterEvent("ValueChanged",  new EventHandler( OnValueChanged ) );
		}

		/// <summary>
		/// Called when the ValueChanged event is fired. 
        /// </summary>
        /// <param name="sender">the sender control.</param>
        /// <param name="e">the event arguments.</param>
        public void OnValueChanged(object sender, EventArgs e)
		{
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressSpinEdit_ValueChangedEvent);
            // The property value is read from the stored control and recorded as returned.
            System.Reflection.PropertyInfo property = GetControl().GetType().GetProperty("Value");
            object value = property.GetValue(GetControl(), null);
            // Set the parameters
            eventObject.SetData(DevExpressControlsConsts.TP_DevExpressSpinEdit_Value, value );
            // Record it in TestComplete.
            RecordEvent( eventObject );
		}

    }
}
