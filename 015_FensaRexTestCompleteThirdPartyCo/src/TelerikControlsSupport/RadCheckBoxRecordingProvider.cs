/*
 * Records a check-box state change. ToggleStateChanged is bridged to the control's
 * StateChangedEventHandler by the generated wrapper, and the handler stores the new toggle state
 * from the event arguments as an integer.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadCheckBox.
    /// </summary>
    public class RadCheckBoxRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadCheckBoxRecordingProvider()
            : base()
        {
            RegisterEvent("ToggleStateChanged", new EventHandler(OnToggleStateChanged), "Telerik.WinControls.UI.StateChangedEventArgs", "Telerik.WinControls.UI.StateChangedEventHandler");
        }

        public void OnToggleStateChanged(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_RadCheckBoxStateChanged_Event);
            Type obj_type = e.GetType();
            // The arguments arrive typed as EventArgs, so ToggleState is read by reflection on
            // their runtime type.
            PropertyInfo info = obj_type.GetProperty("ToggleState");
            Object res = info.GetValue(e, null);
            // The unboxing cast succeeds only for a boxed Int32 or an enum whose underlying type
            // is Int32.
            evt.SetData(ControlEventData.CM_CheckBox_Checked, (Int32)res);
            RecordEvent(evt);
        }
    }
}
