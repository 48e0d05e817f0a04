/*
 * Records an event carrying the full current text of an AutoCompleteBox each time its text
 * changes, between the base provider's attach and detach calls.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgAutoCompleteBoxControlSupport : FensaRex.TestComplete.AgAgent.UI.CustomControls.BaseRecordingProvider
	{
		private AutoCompleteBox m_auto_complete_box;

		protected override void AttachToControlEvents(System.Object control)
		{
            // Kept in a field because DetachFromControlEvents receives no control and must
            // unsubscribe from this same instance.
            m_auto_complete_box = control as AutoCompleteBox;
			m_auto_complete_box.TextChanged += new System.Windows.RoutedEventHandler(OnAutoCompleteBoxTextChanged);
		}



		protected override void DetachFromControlEvents()
		{
            // Removing a freshly built delegate works because delegate equality compares target
            // and method, so it matches the handler added in attach.
            m_auto_complete_box.TextChanged -= new System.Windows.RoutedEventHandler(OnAutoCompleteBoxTextChanged);
        }

		private void OnAutoCompleteBoxTextChanged(System.Object sender, System.Windows.RoutedEventArgs e)
		{
            System.Windows.Controls.AutoCompleteBox tb = sender as System.Windows.Controls.AutoCompleteBox;
			IRecordingEvent ev_desc = CreateEvent(MicrosoftAgControlsConsts.TP_MicrosoftAgAutoCompleteBoxNewTextEvent);
			ev_desc.SetDataString(MicrosoftAgControlsConsts.TP_MicrosoftAgAutoCompleteBoxNewTextData, tb.Text);
			RecordEvent(ev_desc);
		}

	}
}
