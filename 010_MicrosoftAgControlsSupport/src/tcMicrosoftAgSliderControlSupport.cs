/*
 * Records each Slider value change as the same position event the scroll bar provider emits,
 * carrying only the new value and no orientation.
 */
using System;
using System.Windows.Controls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgSliderControlSupport 
        : FensaRex.TestComplete.AgAgent.UI.CustomControls.BaseRecordingProvider
	{

		private Slider slider;


		protected override void AttachToControlEvents(System.Object control)
		{
			slider = (Slider) control;
			slider.ValueChanged += new System.Windows.RoutedPropertyChangedEventHandler<double>(OnSliderValueChanged);
		}



		protected override void DetachFromControlEvents()
		{
            slider.ValueChanged -= new System.Windows.RoutedPropertyChangedEventHandler<double>(OnSliderValueChanged);
		}		

		/// <summary>
		/// Fires on every change to Value, including changes set from code, and e.NewValue gives
		/// the value after the change.
		/// </summary>
		private void  OnSliderValueChanged(object sender, System.Windows.RoutedPropertyChangedEventArgs<double> e)
		{
            FensaRex.TestComplete.AgAgent.UI.CustomControls.IRecordingEvent ev_desc;
			ev_desc = CreateEvent(MicrosoftAgControlsConsts.CM_ScrollBar_wPosition_Event);
			ev_desc.SetDataDouble(MicrosoftAgControlsConsts.CM_ScrollBar_Position, e.NewValue);

			RecordEvent(ev_desc);
		}

	}

}
