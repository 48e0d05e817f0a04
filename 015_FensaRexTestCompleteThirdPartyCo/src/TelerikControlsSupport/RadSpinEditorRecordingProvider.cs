/*
 * Records a spin editor's value on each ValueChanged, reading Value from the control and storing
 * it without a cast.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadSpinEditor.
    /// </summary>
    public class RadSpinEditorRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// ValueChanged is registered with the default EventArgs types, so a generated wrapper
        /// carries the call.
        /// </summary>
        public RadSpinEditorRecordingProvider()
            : base()
        {
            RegisterEvent("ValueChanged", new EventHandler(OnValueChanged));
        }

        public void OnValueChanged(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadSpinEditorValueChangedEvent);

            Type obj_type = sender.GetType();
            // The value comes from the sender, not the arguments, so it reflects the control's
            // state when the event is raised.
            PropertyInfo info = obj_type.GetProperty("Value");
            Object res = info.GetValue(sender, null);
            evt.SetData(ControlEventType.TP_TelerikRadSpinEditorNewValue, res);
            RecordEvent(evt);
        }
    }
}
