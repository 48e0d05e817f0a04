/*
 * Records a date-change event for a calendar control whenever its FocusedDate property changes.
 * The handler is registered for PropertyChanged with argument and handler type names, so the base
 * class routes it through a generated wrapper; it then reads the property name and the new date by
 * reflection.
 */
using System;
using System.Reflection;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadCalendar.
    /// </summary>
    public class RadCalendarRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadCalendarRecordingProvider() : base()
        {
            // The type names let the base class bind this method, shaped like EventHandler, to a
            // PropertyChangedEventHandler event.
            RegisterEvent("PropertyChanged", new EventHandler(OnPropertyChanged), "System.ComponentModel.PropertyChangedEventArgs", "System.ComponentModel.PropertyChangedEventHandler");
        }

        public void OnPropertyChanged(Object sender, EventArgs e)
        {
            Type obj_type = e.GetType();
            PropertyInfo info = obj_type.GetProperty("PropertyName");
            Object res = info.GetValue(e, null);
            String propertyName = (String)res;
            // Changes to any other property are ignored.
            if (propertyName != "FocusedDate")
                return;
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadCalendarDateChangedEvent);
           
            obj_type = sender.GetType();
            info = obj_type.GetProperty(propertyName);
            Object dateValue = info.GetValue(sender, null);
            // Unboxing requires FocusedDate to hold a DateTime; the date-time picker provider uses
            // the same data key.
            DateTime date = (DateTime)dateValue;
            evt.SetData(ControlEventType.TP_CalendarSelectedDate, date);
            RecordEvent(evt);
        }
    }
}
