/*
 * Records text changes of a text box by handling TextChanging and storing the NewValue of the
 * arguments. It uses the same registration and data key as the masked edit box provider, but its
 * own event identifier.
 */
using System;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadTextBox.
    /// </summary>
    public class RadTextBoxRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadTextBoxRecordingProvider() : base()
        {
            // The type names bridge this method, shaped like EventHandler, to a
            // TextChangingEventHandler event through the wrapper.
            RegisterEvent("TextChanging", new EventHandler(OnTextChanging), "Telerik.WinControls.TextChangingEventArgs", "Telerik.WinControls.TextChangingEventHandler");
        }

        #region event handlers
        public void OnTextChanging(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadTextBoxTextChangingEvent);
            Type obj_type = e.GetType();
            // NewValue is read by reflection because the arguments arrive typed as EventArgs.
            PropertyInfo info = obj_type.GetProperty("NewValue");
            Object res = info.GetValue(e, null);

            evt.SetData(ControlEventData.CM_TextEdit_Text, res);
            RecordEvent(evt);
        }
        #endregion
    }
}
