namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  using CustomControls;
  using System;
  using System.Windows.Forms;

  /// <summary>
  /// Records the text shown after each selected-item change of one attached DomainUpDown.
  /// </summary>
  public class DomainUpDownRecordingProvider : BaseRecordingProvider
  {
    private DomainUpDown domainUpDown = null;

    #region  Providers implementation

    // return TRUE if this provider is able to handle with the specified control
    public override bool AcceptControl(Object control)
    {
      return (control is DomainUpDown);
    }

    public void OnSelectedItemChanged(Object source, EventArgs e)
    {
      // Events arriving after detach find the field null and record nothing.
      if (domainUpDown != null)
      {
        FensaRex.TestComplete.CustomControls.IRecordingEvent recordingEvent =
          CreateEvent(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
            MicrosoftControlsConsts.TP_MicrosoftUpDownValueChangedEvent);
        // The Text property is recorded, so the value is the displayed string, not the selected
        // item object.
        recordingEvent.SetData(FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport.
          MicrosoftControlsConsts.TP_MicrosoftUpDownValue, domainUpDown.Text);

        RecordEvent(recordingEvent);
      }
    }

    public override void AttachToControlEvents(Object control)
    {
      domainUpDown = control as DomainUpDown;
      domainUpDown.SelectedItemChanged += new EventHandler(OnSelectedItemChanged);
    }

    public override void DetachFromControlEvents()
    {
      domainUpDown.SelectedItemChanged -= new EventHandler(OnSelectedItemChanged);
      domainUpDown = null;
    }

    #endregion
  }
}
