/*
 * Records toggle-button state changes, reading ToggleState from the event arguments and storing it
 * as an integer under the toggle button data key.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadToggleButton.
    /// </summary>
    public class RadToggleButtonRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadToggleButtonRecordingProvider()
            : base()
        {
            // This is bridged to StateChangedEventHandler, the same handler type the check-box
            // provider uses.
            RegisterEvent("ToggleStateChanged", new EventHandler(OnToggleStateChanged),  "Telerik.WinControls.UI.StateChangedEventArgs", "Telerik.WinControls.UI.StateChangedEventHandler");
        }


        public void OnToggleStateChanged(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadToggleButtonStateChangedEvent);
            Type obj_type = e.GetType();
            PropertyInfo info = obj_type.GetProperty("ToggleState");
            Object res = info.GetValue(e, null);
            // The unboxing cast succeeds only for a boxed Int32 or an enum whose underlying type
            // is Int32.
            evt.SetData(ControlEventData.CM_ToggleButton_Checked, (Int32) res );
            RecordEvent(evt);
        }
    }
}
