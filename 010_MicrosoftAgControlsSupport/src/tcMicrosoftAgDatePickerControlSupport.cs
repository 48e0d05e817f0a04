/*
 * Records a DatePicker's newly selected date using the same event and data ids as the calendar
 * provider, so both controls yield identical date-selection events.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgDatePickerControlSupport : BaseRecordingProvider
	{
        private DatePicker date_picker;

		protected override void AttachToControlEvents(System.Object control)
		{
            // The direct cast throws InvalidCastException if the control is not a DatePicker,
            // instead of leaving the field null.
            date_picker = (System.Windows.Controls.DatePicker) control;
            date_picker.SelectedDateChanged += new System.EventHandler<System.Windows.Controls.SelectionChangedEventArgs>(OnSelectedDatesChanged);
		}



		protected override void DetachFromControlEvents()
		{
            date_picker.SelectedDateChanged -= new EventHandler<SelectionChangedEventArgs>(OnSelectedDatesChanged);
		}

		private void OnSelectedDatesChanged(System.Object sender, SelectionChangedEventArgs e)
		{
			// A change with no added date records nothing; otherwise the last added date is
			// converted to an OLE Automation double.
			if (e.AddedItems == null || e.AddedItems.Count == 0)
				return;
			IRecordingEvent evt = CreateEvent(MicrosoftAgControlsConsts.TP_MicrosoftAgCalendarSelectDateEvent);
			evt.SetDataDouble(MicrosoftAgControlsConsts.TP_MicrosoftAgCalendarSelectedDate, ((DateTime)e.AddedItems[e.AddedItems.Count-1]).ToOADate());
			RecordEvent(evt);
		}
	}	
}
