/*
 * Records a value change of a date-time picker, taking the new date from the control's Value
 * property and storing it under the data key that the calendar provider also uses.
 */
using System;
using System.Reflection;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadDateTimePicker.
    /// </summary>
    public class RadDateTimePickerRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadDateTimePickerRecordingProvider()
            : base()
        {
            // With the default registration, ValueChanged is still routed through a generated
            // wrapper.
            RegisterEvent("ValueChanged", new EventHandler(OnValueChanged));
        }

        public void OnValueChanged(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadDateTimePickerValueChangedEvent);

            Type obj_type = sender.GetType();
            // The date is read from the sender, not from the arguments, so it is the control's
            // value when the event is raised.
            PropertyInfo info = obj_type.GetProperty("Value");
            Object dateValue = info.GetValue(sender, null);
            // Unboxing requires Value to hold a DateTime.
            DateTime date = (DateTime)dateValue;
            evt.SetData(ControlEventType.TP_CalendarSelectedDate, date);
            RecordEvent(evt);
        }
    }
}
