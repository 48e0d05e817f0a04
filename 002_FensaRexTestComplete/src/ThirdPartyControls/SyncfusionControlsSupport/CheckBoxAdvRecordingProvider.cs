/*
 * Hooks CheckStateChanged on the control and records a checkbox click event carrying the state
 * read from its CheckState property.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ThirdPartyControls;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport {
    public class CheckBoxAdvRecordingProvider : EventHandlersList {  
        public CheckBoxAdvRecordingProvider() : base() {
            this.RegisterEvent("CheckStateChanged", new EventHandler(this.OnCheckStateChanged));
        }
        public void OnCheckStateChanged(object sender, System.EventArgs e) {
            // sender is the control itself, passed through by the generated listener method.
            object checkBoxAdv = sender;
            if(checkBoxAdv != null) {
                IRecordingEvent rec_event = this.CreateEvent(ControlEventType.CM_CheckBox_ClickButton_Event);
                // Unchecked is the starting value, so a CheckState outside the three cases is
                // recorded as 0.
                SyncfusionControlsConsts.TCCheckBoxCheckState check_state = SyncfusionControlsConsts.TCCheckBoxCheckState.cbUnChecked;
                Type checkbox_type = checkBoxAdv.GetType();
                PropertyInfo pi = checkbox_type.GetProperty("CheckState");
                object property_res = pi.GetValue(checkBoxAdv, null);
                // The property value must unbox as System.Windows.Forms.CheckState; Unchecked maps
                // to 0, Checked to 1 and Indeterminate to 2.
                switch((CheckState)property_res) {
                    case CheckState.Unchecked:
                        check_state = SyncfusionControlsConsts.TCCheckBoxCheckState.cbUnChecked;
                        break;
                    case CheckState.Checked:
                        check_state = SyncfusionControlsConsts.TCCheckBoxCheckState.cbChecked;
                        break;
                    case CheckState.Indeterminate:
                        check_state = SyncfusionControlsConsts.TCCheckBoxCheckState.cbGrayed;
                        break;
                }
                // Stored as the enum's int, so a checkbox turned indeterminate records cbGrayed,
                // which is 2.
                rec_event.SetData(ControlEventData.CM_CheckBox_Checked, (int)check_state);
                this.RecordEvent(rec_event);
            }
        }
    }
}
