/*
 * Records each Scroll event of a ScrollBar as a position event carrying the new value and the
 * bar's orientation. It uses the same event id as the slider provider, with orientation as the
 * extra field.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgScrollBarControlSupport 
        : FensaRex.TestComplete.AgAgent.UI.CustomControls.BaseRecordingProvider
	{
		private System.Windows.Controls.Primitives.ScrollBar scroll_bar;


		protected override void AttachToControlEvents(System.Object control)
		{
			// Direct cast: a control that is not a ScrollBar throws InvalidCastException here,
			// before any handler is added.
			scroll_bar = (System.Windows.Controls.Primitives.ScrollBar) control;
			scroll_bar.Scroll += new System.Windows.Controls.Primitives.ScrollEventHandler(OnScrollBarScroll);
		}



		protected override void DetachFromControlEvents()
		{
			scroll_bar.Scroll -= new System.Windows.Controls.Primitives.ScrollEventHandler(OnScrollBarScroll);
		}

		private void OnScrollBarScroll(System.Object sender, System.Windows.Controls.Primitives.ScrollEventArgs e)
		{
			System.Windows.Controls.Primitives.ScrollBar sb = sender as System.Windows.Controls.Primitives.ScrollBar;
			IRecordingEvent ev_desc = CreateEvent(MicrosoftAgControlsConsts.CM_ScrollBar_wPosition_Event);
			// e.NewValue is the position after the scroll, not the one before it.
			ev_desc.SetDataDouble(MicrosoftAgControlsConsts.CM_ScrollBar_Position, e.NewValue);
			// Orientation is stored as its enum integer, so Horizontal is 0 and Vertical is 1.
			ev_desc.SetDataInt32(MicrosoftAgControlsConsts.TP_MicrosoftAgScrollBarOrientationData, (int)sb.Orientation);
			RecordEvent(ev_desc);
		}

	}
}
