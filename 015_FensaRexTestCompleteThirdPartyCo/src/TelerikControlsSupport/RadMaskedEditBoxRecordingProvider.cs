/*
 * Records text changes of a masked edit box by handling TextChanging through the generated wrapper
 * and storing the NewValue of the arguments as the text.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadMaskedEditBox.
    /// </summary>
    public class RadMaskedEditBoxRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadMaskedEditBoxRecordingProvider()
            : base()
        {
            // The type names bridge this method, shaped like EventHandler, to a
            // TextChangingEventHandler event.
            RegisterEvent("TextChanging", new EventHandler(OnTextChanging), "Telerik.WinControls.TextChangingEventArgs", "Telerik.WinControls.TextChangingEventHandler");
        }

        #region event handlers
        public void OnTextChanging(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadMaskedEditBoxValueChangedEvent);
            Type obj_type = e.GetType();
            // NewValue is read by reflection from the arguments and stored without a cast, so the
            // data holds whatever type the arguments give.
            PropertyInfo info = obj_type.GetProperty("NewValue");
            Object res = info.GetValue(e, null);

            evt.SetData(ControlEventData.CM_TextEdit_Text, res);
            RecordEvent(evt);
        }
        #endregion
    }
}
