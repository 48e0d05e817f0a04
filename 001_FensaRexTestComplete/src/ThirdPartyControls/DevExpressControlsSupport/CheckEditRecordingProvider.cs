using System;
using FensaRex.TestComplete.CustomControls;
using System.Windows.Forms;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of a DevExpress check box.
	/// </summary>
    public class CheckEditRecordingProvider : BaseControlRecordingProvider
    {
        /// <summary>
        /// Initialized an instance of the CheckEditRecordingProvider class,
        /// which serializes events of a DevExpress check edit.
        /// </summary>
		public CheckEditRecordingProvider() : base() 
		{
			// Use RegisterEvent  methods defined in the EventHandlersList class.
			RegisterEvent("CheckStateChanged",  new EventHandler( OnCheckStateChanged ) );
		}

		/// <summary>
		/// Called when the check state of the CheckEdit control changes.
		/// </summary>
		/// <param name="sender">The object that fires the event.</param>
		/// <param name="e">The event arguments.</param> 
		public void OnCheckStateChanged(object sender, EventArgs e)
		{
			// Create the TestComplete event and set its parameters.
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressCheckEdit_CheckStateChangedEvent);
            // Reads the state from the stored control rather than sender, so it needs the provider
            // to be attached.
            System.Reflection.PropertyInfo checkStateProperty = GetControl().GetType().GetProperty("CheckState");
            // The property value is cast to the Windows Forms CheckState and recorded as its
            // integer value.
            CheckState checkState = (CheckState)checkStateProperty.GetValue(GetControl(), null);
            // Set the parameters
            eventObject.SetData(DevExpressControlsConsts.TP_DevExpressCheckEdit_CheckState, (int)checkState);
            // Record it in TestComplete.
			RecordEvent( eventObject );	
        }

    }
}
