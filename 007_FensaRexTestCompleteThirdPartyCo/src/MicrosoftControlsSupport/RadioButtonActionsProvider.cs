/*
 * Exposes a RadioButton's Checked state as a read-write member named wChecked while a control is
 * attached.
 */
namespace FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport
{
  using CustomControls;
  using System;
  using System.Windows.Forms;

  public class RadioButtonActionsProvider : BaseActionsProvider
  {
    private RadioButton radioButton = null;

    /// <summary>
    /// Needs an attached control; radioButton is null before AttachToControl and after
    /// DetachFromControl.
    /// </summary>
    [AccessibleMember]
    public bool wChecked
    {
      get { return radioButton.Checked; }
      set { radioButton.Checked = value; }
    }

    #region  Providers implementation

    public override bool AcceptControl(Object control)
    {
      return (control is RadioButton);
    }

    public override void AttachToControl(Object control)
    {
      radioButton = control as RadioButton;
    }

    public override void DetachFromControl()
    {
      radioButton = null;
    }

    #endregion
  }
}
