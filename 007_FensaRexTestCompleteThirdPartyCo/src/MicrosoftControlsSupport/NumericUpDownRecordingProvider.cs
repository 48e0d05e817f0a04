/*
 * Records value changes of a NumericUpDown: attaching hooks ValueChanged, each change records an
 * up-down value event with the control's Value, and detaching unhooks it and drops the reference.
 */
namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  using CustomControls;
  using System;
  using System.Windows.Forms;

  public class NumericUpDownRecordingProvider : BaseRecordingProvider
  {
    private NumericUpDown numericUpDown = null;

    #region  Providers implementation

    // return TRUE if this provider is able to handle with the specified control
    public override bool AcceptControl(Object control)
    {
      return (control is NumericUpDown);
    }

    public void OnValueChanged(Object source, EventArgs e)
    {
      // Null after detach, so a late call records nothing.
      if (numericUpDown != null)
      {
        FensaRex.TestComplete.CustomControls.IRecordingEvent recordingEvent =
          CreateEvent(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
            MicrosoftControlsConsts.TP_MicrosoftUpDownValueChangedEvent);

        // Value is a decimal here, while the domain up-down provider stores its Text string under
        // the same key.
        recordingEvent.SetData(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
          MicrosoftControlsConsts.TP_MicrosoftUpDownValue, numericUpDown.Value);

        RecordEvent(recordingEvent);
      }
    }

    public override void AttachToControlEvents(Object control)
    {
      numericUpDown = control as NumericUpDown;
      numericUpDown.ValueChanged += new EventHandler(OnValueChanged);
    }

    public override void DetachFromControlEvents()
    {
      numericUpDown.ValueChanged -= new EventHandler(OnValueChanged);
      numericUpDown = null;
    }

    #endregion
  }
}
