/*
 * Records date selection in a WPF calendar by registering a handler for SelectedDatesChanged with
 * EventHandlersList, which wraps it to fit the event's generic handler type. The handler reads
 * AddedItems and its Length through reflection, so no WPF type is named in code, and records the
 * last added date without its time part.
 */
using System;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  public class WPFTookitCalendarRecordingProvider : EventHandlersList
  {
    public WPFTookitCalendarRecordingProvider()
    {
      // The handler type name uses the `1<...> form that FindType splits into the generic type and
      // its argument.
      RegisterEvent("SelectedDatesChanged", new EventHandler(OnSelectedDateChanged), 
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
        // A deselection adds nothing, so there is no new date to record.
        if (length == 0)
          return;

        // The cast requires AddedItems to be an object array.
        Object[] array = (Object[])addedItems;

        // Only the last added date is recorded, e.g. with three dates added, index 2.
        DateTime newDateTime = (DateTime)array[length - 1];

        FensaRex.TestComplete.CustomControls.IRecordingEvent recordingEvent =
          CreateEvent(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
            MicrosoftControlsConsts.TP_MicrosoftWPFToolkitCalendarDateChanged);
        // Date drops the time of day, leaving midnight of the selected day.
        recordingEvent.SetData(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
          MicrosoftControlsConsts.TP_MicrosoftWPFToolkitCalendarNewDate, newDateTime.Date);

        RecordEvent(recordingEvent);
      }
    }
  }
}
