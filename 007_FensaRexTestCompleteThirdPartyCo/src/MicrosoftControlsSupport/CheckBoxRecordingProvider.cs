/*
 * Records check state changes of a CheckBox: attaching hooks CheckStateChanged, and each change
 * records a check-state event carrying the state as a numeric code. Detach unhooks the handler and
 * clears the control reference, so it needs a prior attach.
 */
namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  using CustomControls;
  using System;
  using System.Windows.Forms;

  public class CheckBoxRecordingProvider : BaseRecordingProvider
  {
    private CheckBox checkBox = null;

    private void OnCheckStateChanged(object sender, EventArgs e)
    {
      // After detach the reference is null and a late call records nothing.
      if (checkBox != null)
      {
        FensaRex.TestComplete.CustomControls.IRecordingEvent recordingEvent =
          CreateEvent(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
            MicrosoftControlsConsts.TP_MicrosoftCheckBoxCheckStateChangedEvent);

        // Maps Unchecked to 0, Checked to 1 and Indeterminate to 2, the cbGrayed code.
        MicrosoftControlsConsts.TCCheckBoxCheckState tcCheckState = MicrosoftControlsConsts.TCCheckBoxCheckState.cbUnChecked;
        switch (checkBox.CheckState)
        {
          case CheckState.Unchecked:
            tcCheckState = MicrosoftControlsConsts.TCCheckBoxCheckState.cbUnChecked;
            break;

          case CheckState.Checked:
            tcCheckState = MicrosoftControlsConsts.TCCheckBoxCheckState.cbChecked;
            break;

          case CheckState.Indeterminate:
            tcCheckState = MicrosoftControlsConsts.TCCheckBoxCheckState.cbGrayed;
            break;
        }

        recordingEvent.SetData(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
          MicrosoftControlsConsts.TP_MicrosoftCheckBoxCheckState,
            (int)tcCheckState);

        RecordEvent(recordingEvent);
      }
    }

    #region  Providers implementation

    public override bool AcceptControl(Object control)
    {
      return (control is CheckBox);
    }

    public override void AttachToControlEvents(Object control)
    {
      checkBox = control as CheckBox;
      // A new EventHandler over the same method and instance compares equal, so the -= in detach
      // removes this one.
      checkBox.CheckStateChanged += new EventHandler(OnCheckStateChanged);
    }

    public override void DetachFromControlEvents()
    {
      checkBox.CheckStateChanged -= new EventHandler(OnCheckStateChanged);
      checkBox = null;
    }

    #endregion


  }
}
