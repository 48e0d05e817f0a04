/*
 * Records a track bar's value on each ValueChanged, reading Value from the sender by reflection.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using System.Reflection;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadTrackBar.
    /// </summary>
    public class RadTrackBarRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadTrackBarRecordingProvider()
            : base()
        {
            // The default registration routes the call through a generated wrapper.
            RegisterEvent("ValueChanged", new EventHandler(OnValueChanged));
        }

        #region event handlers
        public void OnValueChanged(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadTrackBarValueChangedEvent);

            Type obj_type = sender.GetType();
            PropertyInfo info = obj_type.GetProperty("Value");
            Object res = info.GetValue(sender, null);
            // The value is stored under the scroll bar's value key, so the two providers share one
            // data key and differ only by their event identifier.
            evt.SetData(ControlEventType.TP_TelerikRadScrollBarValue, res);
            RecordEvent(evt);
        }
        #endregion
    }
}
