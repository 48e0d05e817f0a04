/*
 * Records date changes of a WPF date picker in the same way as the calendar provider: a
 * SelectedDateChanged handler is registered for wrapping, it reads AddedItems through reflection,
 * and records the last added date without its time part.
 */
using System;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  public class WPFTookitDatePickerRecordingProvider : EventHandlersList
  {
    public WPFTookitDatePickerRecordingProvider()
    {
      // The generic handler type name is resolved by FindType when the provider attaches.
      RegisterEvent("SelectedDateChanged", new EventHandler(OnSelectedDateChanged), 
        "System.Windows.Controls.SelectionChangedEventArgs", "System.EventHandler`1<System.Windows.Controls.SelectionChangedEventArgs>");
    }

    public void OnSelectedDateChanged(Object sender, EventArgs e)
    {
      // Sender comes from the emitted wrapper, which passes on the event's sender.
      if (sender != null)      
      {
        Type argsType = e.GetType();
        PropertyInfo property = argsType.GetProperty("AddedItems");
        Object addedItems = property.GetValue(e, null);

        Type addedItemsType = addedItems.GetType();
        PropertyInfo lengthProperty = addedItemsType.GetProperty("Length");
        Object lengthValue = lengthProperty.GetValue(addedItems, null);

        int length = (int)lengthValue;
        // A cleared date adds nothing, so there is no new date to record.
        if (length == 0)
          return;

        // The cast requires AddedItems to be an object array.
        Object[] array = (Object[])addedItems;

        // The last added item is taken as the new date.
        DateTime newDateTime = (DateTime)array[length - 1];

        FensaRex.TestComplete.CustomControls.IRecordingEvent recordingEvent =
          CreateEvent(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
            MicrosoftControlsConsts.TP_MicrosoftWPFToolkitDatePickerDateChanged);
        // The picker records under its own event id but reuses the calendar's new-date key, so
        // both providers report the date the same way.
        recordingEvent.SetData(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
          MicrosoftControlsConsts.TP_MicrosoftWPFToolkitCalendarNewDate, newDateTime.Date);

        RecordEvent(recordingEvent);
      }
    }
  }
}
