/*
 * Records a TextBox's whole current text as a string on each TextChanged, so typing "abc" yields
 * three events holding "a", "ab" and "abc".
 */
using System;
using System.Windows;
using System.Windows.Controls;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgTextBoxControlSupport : FensaRex.TestComplete.AgAgent.UI.CustomControls.BaseRecordingProvider
	{
		private TextBox m_text_box;

		protected override void AttachToControlEvents(System.Object control)
		{
			// Stored for DetachFromControlEvents, which must remove the handler from this same
			// box.
			m_text_box = control as TextBox;
			m_text_box.TextChanged += new System.Windows.Controls.TextChangedEventHandler(OnTextBoxTextChanged);
		}



		protected override void DetachFromControlEvents()
		{
			m_text_box.TextChanged -= new System.Windows.Controls.TextChangedEventHandler(OnTextBoxTextChanged);
		}

		private void OnTextBoxTextChanged(System.Object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			// Reads Text from the sender, which is the same box stored at attach time.
			TextBox tb = sender as TextBox;
			IRecordingEvent ev_desc = CreateEvent(MicrosoftAgControlsConsts.TP_MicrosoftAgTextBoxNewTextEvent);
			ev_desc.SetDataString(MicrosoftAgControlsConsts.TP_MicrosoftAgTextBoxNewTextData, tb.Text);
			RecordEvent(ev_desc);
		}
	}
}
