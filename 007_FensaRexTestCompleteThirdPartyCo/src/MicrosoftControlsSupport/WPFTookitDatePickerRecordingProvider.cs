using System;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  /// <summary>
  /// Hooks the toolkit DatePicker's SelectedDateChanged reflectively, reusing the calendar's args
  /// handling.
  /// </summary>
  public class WPFTookitDatePickerRecordingProvider : EventHandlersList
  {
    public WPFTookitDatePickerRecordingProvider()
    {
      RegisterEvent("SelectedDateChanged", new EventHandler(OnSelectedDateChanged), 
        "System.Windows.Controls.SelectionChangedEventArgs", "System.EventHandler`1<System.Windows.Controls.SelectionChangedEventArgs>");
    }

    public void OnSelectedDateChanged(Object sender, EventArgs e)
    {
      // e and its AddedItems are assumed present once sender is non-null.
      if (sender != null)      
      {
        Type typeProperty = e.GetType();
        PropertyInfo property = typeProperty.GetProperty("AddedItems");
        Object pvalue = property.GetValue(e, null);

        Type arType = pvalue.GetType();
        PropertyInfo lengthProperty = arType.GetProperty("Length");
        Object lvalue = lengthProperty.GetValue(pvalue, null);

        int length = (int)lvalue;
        // A cleared date adds nothing, so there is no new date to record.
        if (length == 0)
          return;

        // The cast requires AddedItems to be an object array.
        Object[] array = (Object[])pvalue;

        // The last added item is taken as the new date.
        DateTime newDateTime = (DateTime)array[length - 1];

        FensaRex.TestComplete.CustomControls.IRecordingEvent recordingEvent =
          CreateEvent(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
            MicrosoftControlsConsts.TP_MicrosoftWPFToolkitDatePickerDateChanged);
        // The payload uses the calendar's new-date id, so both date events carry data under the
        // same key.
        recordingEvent.SetData(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
          MicrosoftControlsConsts.TP_MicrosoftWPFToolkitCalendarNewDate, newDateTime.Date);

        RecordEvent(recordingEvent);
      }
    }
  }
}
