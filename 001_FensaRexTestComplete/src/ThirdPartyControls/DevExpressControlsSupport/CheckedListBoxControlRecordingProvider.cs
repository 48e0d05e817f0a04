using System;
using FensaRex.TestComplete.CustomControls;
using System.Windows.Forms;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
	/// Provides serialization of a DevExpress checked list box control.
	/// </summary>
    public class CheckedListBoxControlRecordingProvider : BaseControlRecordingProvider
    {
        /// <summary>
        /// Initialized an instance of the CheckedListBoxControlRecordingProvider class,
        /// which serializes events of a DevExpress checked list box control.
        /// </summary>
		public CheckedListBoxControlRecordingProvider() : base() 
		{
			// Use RegisterEvent  methods defined in the EventHandlersList class.
			RegisterEvent("ItemCheck",  new EventHandler( OnItemCheck ), "DevExpress.XtraEditors.Controls.ItemCheckEventArgs", "DevExpress.XtraEditors.Controls.ItemCheckEventHandler" );
		}

		/// <summary>
		/// Called when an event is received from the CheckedListBoxControl control.
		/// </summary>
		/// <param name="sender">The object that fires the event.</param>
		/// <param name="e">The DevExpress.XtraEditors.Controls.ItemCheckEventArgs value containing the object's data.</param> 
		public void OnItemCheck(object sender, EventArgs e)
		{
			// Create the TestComplete event and set its parameters.
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressCheckedListBoxControl_ItemCheckEvent);
            // The arguments type is a DevExpress type not referenced at compile time, so its
            // properties are read by reflection.
            System.Type type = e.GetType();
            // Set the parameters
            eventObject.SetData(DevExpressControlsConsts.TP_DevExpressListBoxControl_ItemIndex, type.GetProperty("Index").GetValue(e, null));
            // State is cast to the Windows Forms CheckState and recorded as an integer.
            eventObject.SetData(DevExpressControlsConsts.TP_DevExpressCheckedListBoxControl_ItemState, (int)(CheckState)type.GetProperty("State").GetValue(e, null));
            // Record it in TestComplete.
			RecordEvent( eventObject );	
        }

    }
}
