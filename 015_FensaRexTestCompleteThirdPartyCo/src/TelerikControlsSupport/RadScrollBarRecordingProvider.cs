/*
 * Records a scroll bar's value each time ValueChanged fires, reading Value from the sender by
 * reflection.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;
using System.Reflection;


namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadScrollBar.
    /// </summary>
    public class RadScrollBarRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadScrollBarRecordingProvider()
            : base()
        {
            // The default registration still routes the call through a generated wrapper.
            RegisterEvent("ValueChanged", new EventHandler(OnValueChanged));
        }

        #region event handlers
        public void OnValueChanged(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadScrollBarValueChangedEvent);

            Type obj_type = sender.GetType();
            PropertyInfo info = obj_type.GetProperty("Value");
            Object res = info.GetValue(sender, null);
            // The value is stored without conversion; the track bar provider stores its value
            // under this same key.
            evt.SetData(ControlEventType.TP_TelerikRadScrollBarValue, res);
            RecordEvent(evt);
        }
        #endregion
    }
}
