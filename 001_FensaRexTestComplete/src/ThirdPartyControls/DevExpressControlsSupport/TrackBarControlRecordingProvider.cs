using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of DevExpressTrackBarEvents events.
	/// </summary>
    public class TrackBarControlRecordingProvider : BaseControlRecordingProvider
    {
		/// <summary>
		/// Initializes an instance of the TrackBarControlRecordingProvider class using
		/// the RegisterEvent method defined in the EventHandlersList class.
		/// </summary>
		public TrackBarControlRecordingProvider() : base()
		{
			RegisterEvent("EditValueChanged",  new EventHandler( OnEditValueChanged ) );
		}

		/// <summary>
		/// Called when the EditValueChanged event is fired. 
		/// </summary>
		/// <param name="sender">the sender control.</param>
		/// <param name="e">the event arguments.</param>
		public void OnEditValueChanged(object sender, EventArgs e)
		{
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressTrackBarControl_EditValueChangedEvent);
            // Set the parameters
            System.Reflection.PropertyInfo property = GetControl().GetType().GetProperty("Value");
            // Recorded under the shared track bar position data identifier, not a
            // DevExpress-specific one.
            object value = property.GetValue(GetControl(), null);
            eventObject.SetData(ControlEventData.CM_TrackBar_Position, value);
            // Record it in TestComplete.
            RecordEvent( eventObject );	
		}

    }
}
