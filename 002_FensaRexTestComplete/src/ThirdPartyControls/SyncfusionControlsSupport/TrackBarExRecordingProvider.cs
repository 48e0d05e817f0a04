/*
 * Records a trackbar position event whenever ValueChanged fires, taking the position from the
 * control's Value property by reflection.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ThirdPartyControls;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport {
    public class TrackBarExRecordingProvider: EventHandlersList {
        public TrackBarExRecordingProvider() : base() {
            this.RegisterEvent("ValueChanged", new EventHandler(this.OnValueChanged));
        }
        public void OnValueChanged(object sender, System.EventArgs e) {
            if(sender != null) {
                IRecordingEvent rec_event = this.CreateEvent(ControlEventType.CM_TrackBar_wPosition_Event);
                Type sender_type = sender.GetType();
                PropertyInfo valuePi = sender_type.GetProperty("Value");
                // The value is passed boxed as returned, with no range check or conversion.
                object valueResObj = valuePi.GetValue(sender, null);
                rec_event.SetData(ControlEventData.CM_TrackBar_Position, valueResObj);
                this.RecordEvent(rec_event);
            }
        }
    }
}
