/*
 * Records drop-down and close-up events for a combo-box control from its DropDown and Click
 * events, reading DroppedDown and DropDownStyle by reflection.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ThirdPartyControls;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport {
    public class ComboBoxBaseRecordingProvider : EventHandlersList {
        public ComboBoxBaseRecordingProvider() : base() {
            this.RegisterEvent("DropDown", new EventHandler(this.OnDropDown));
            this.RegisterEvent("Click", new EventHandler(this.OnClick));
        }
        public void OnClick(object sender, System.EventArgs e) {
            if(sender != null) {
                Type sender_type = sender.GetType();
                PropertyInfo droppedDownPi = sender_type.GetProperty("DroppedDown");
                object droppedDownResObj = droppedDownPi.GetValue(sender, null);
                PropertyInfo dropDownStylePi = sender_type.GetProperty("DropDownStyle");
                object dropDownStyleResObj = dropDownStylePi.GetValue(sender, null);
                
                // A click that leaves the list closed counts as a close-up, except in
                // ComboBoxStyle.Simple, whose list is always shown. Both properties must exist and
                // unbox as bool and ComboBoxStyle.
                if(((bool)droppedDownResObj == false) && ((ComboBoxStyle)dropDownStyleResObj != ComboBoxStyle.Simple)) {
                    this.RecordEvent(CreateEvent(SyncfusionControlsConsts.TP_SyncfusionComboBoxBase_CloseUp));
                }
            }
        }
        public void OnDropDown(object sender, System.EventArgs e) {
            if(sender != null) {
                // The DropDown event alone is the signal, and no data is attached.
                this.RecordEvent(CreateEvent(SyncfusionControlsConsts.TP_SyncfusionComboBoxBase_DropDown));
            }
        }
    }
}
