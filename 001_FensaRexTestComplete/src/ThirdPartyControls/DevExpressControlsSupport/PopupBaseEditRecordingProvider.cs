using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of PopupBaseEdit events.
	/// </summary>
    public class PopupBaseEditRecordingProvider : BaseControlRecordingProvider
    {
        /// <summary>
        /// Initializes an instance of the PopupBaseEditRecordingProvider class using
        /// the RegisterEvent method defined in the EventHandlersList class.
        /// </summary>
		public PopupBaseEditRecordingProvider() : base()
		{
			// Popup uses plain EventArgs, so no proxy is needed for it.
			RegisterEvent("Popup",  new EventHandler( OnPopup ) );
			// CloseUp needs a proxy because its handler type takes CloseUpEventArgs.
			RegisterEvent("CloseUp",  new EventHandler( OnCloseUp ), "DevExpress.XtraEditors.Controls.CloseUpEventArgs", "DevExpress.XtraEditors.Controls.CloseUpEventHandler" );
		}

		/// <summary>
		/// Called when the Popup event is fired. 
		/// </summary>
		/// <param name="sender">the sender control.</param>
		/// <param name="e">the event arguments.</param>
		public void OnPopup(object sender, EventArgs e)
		{
            // Opening and closing share one event type; the Dropped value tells them apart.
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressPopupBaseEdit_PopupEvent);
            // Set the parameters
            eventObject.SetData(ControlEventData.CM_DropDown_Dropped, true);
            // Record it in TestComplete.
            RecordEvent(eventObject);
		}

		/// <summary>
		/// Called when the CloseUp event is fired. 
		/// </summary>
		/// <param name="sender">the sender control.</param>
		/// <param name="e">the event arguments.</param>
		public void OnCloseUp(object sender, EventArgs e)
		{
            // CloseUpEventArgs is read by reflection, comparing the mode by its name string.
            System.Type type = e.GetType();
            // Only a close with mode "ButtonClick" is recorded; every other close mode is ignored.
            if (type.GetProperty("CloseMode").GetValue(e, null).ToString() == "ButtonClick")
            {
                IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressPopupBaseEdit_PopupEvent);
                // Set the parameters
                eventObject.SetData(ControlEventData.CM_DropDown_Dropped, false);
                // Record it in TestComplete.
                RecordEvent(eventObject);
            }
		}

    }
}
