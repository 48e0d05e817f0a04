/*
 * Turns a Calendar's selection changes into recorded date-selection events; attach stores the
 * control and subscribes, and detach unsubscribes from the stored control.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgCalendarControlSupport : BaseRecordingProvider
	{
		private System.Windows.Controls.Calendar calendar;

		protected override void AttachToControlEvents(System.Object control)
		{
			calendar = (System.Windows.Controls.Calendar) control;
			calendar.SelectedDatesChanged += new EventHandler<System.Windows.Controls.SelectionChangedEventArgs>(OnSelectedDatesChanged);
		}

		protected override void DetachFromControlEvents()
		{
			calendar.SelectedDatesChanged -= new EventHandler<SelectionChangedEventArgs>(OnSelectedDatesChanged);
		}

		private void OnSelectedDatesChanged(System.Object sender, SelectionChangedEventArgs e)
		{
			// A change that only removes dates, such as clearing the selection, records nothing.
			if (e.AddedItems == null || e.AddedItems.Count == 0)
				return;
			IRecordingEvent evt = CreateEvent(MicrosoftAgControlsConsts.TP_MicrosoftAgCalendarSelectDateEvent);
			// When several dates are added at once, only the last one is recorded, as an OLE
			// Automation date; for example, noon on 1 Jan 1900 becomes 2.5.
			evt.SetDataDouble(MicrosoftAgControlsConsts.TP_MicrosoftAgCalendarSelectedDate, ((DateTime)e.AddedItems[e.AddedItems.Count-1]).ToOADate());
			RecordEvent(evt);
		}
	}	
}
