/*
 * Records drop-down state changes of a combo-drop-down control from its DropDown and Click events,
 * attaching the DroppedDown value read by reflection.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ThirdPartyControls;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport {
    public class ComboDropDownRecordingProvider : EventHandlersList {
        public ComboDropDownRecordingProvider() : base() {
            this.RegisterEvent("DropDown", new EventHandler(this.OnDropDown));
            this.RegisterEvent("Click", new EventHandler(this.OnClick));
        }
        public void OnDropDown(object sender, System.EventArgs e) {
            if(sender != null) {
                IRecordingEvent rec_event = this.CreateEvent(SyncfusionControlsConsts.TP_SyncfusionComboDropDown_DropDownChanged);
                Type sender_type = sender.GetType();
                PropertyInfo droppedDownPi = sender_type.GetProperty("DroppedDown");
                object droppedDownResObj = droppedDownPi.GetValue(sender, null);
                // The boxed value is passed as read, so the recorded state is whatever the
                // property reports at the moment the event fires.
                rec_event.SetData(ControlEventData.CM_DropDown_Dropped, droppedDownResObj);
                this.RecordEvent(rec_event);
            }
        }
        public void OnClick(object sender, System.EventArgs e) {
            if(sender != null) {
                Type sender_type = sender.GetType();
                PropertyInfo droppedDownPi = sender_type.GetProperty("DroppedDown");
                // DroppedDown must unbox as bool here.
                bool droppedDown = (bool)droppedDownPi.GetValue(sender, null);
                // Only a click that finds the list closed is recorded, as a close-up whose Dropped
                // data is therefore false.
                if(droppedDown == false) {
                    IRecordingEvent rec_event = this.CreateEvent(SyncfusionControlsConsts.TP_SyncfusionComboDropDown_CloseUp);
                    rec_event.SetData(ControlEventData.CM_DropDown_Dropped, droppedDown);
                    this.RecordEvent(rec_event);
                }
            }
        }
    }
}
