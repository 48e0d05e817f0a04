/*
 * Records a PasswordBox's complete current password as a string data value on every
 * PasswordChanged. Each change therefore yields one event holding the whole value, not just the
 * character that changed.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using FensaRex.TestComplete.AgAgent.UI.CustomControls;

namespace MicrosoftAgControlsSupport
{
	public class tcMicrosoftAgPasswordBoxControlSupport 
        : FensaRex.TestComplete.AgAgent.UI.CustomControls.BaseRecordingProvider
	{
        private PasswordBox m_password_box;

        protected override void AttachToControlEvents(System.Object control)
        {
            // Stored so that DetachFromControlEvents, which takes no argument, can unsubscribe
            // from the same box; attach must therefore run before detach.
            m_password_box = control as PasswordBox;
            m_password_box.PasswordChanged += new System.Windows.RoutedEventHandler(OnPasswordBoxPasswordChanged);
        }



        protected override void DetachFromControlEvents()
        {
            m_password_box.PasswordChanged -= new System.Windows.RoutedEventHandler(OnPasswordBoxPasswordChanged);
        }

        private void OnPasswordBoxPasswordChanged(System.Object sender, System.Windows.RoutedEventArgs e)
        {
            // The sender is the box the handler was attached to, so its Password already holds the
            // value after the change.
            System.Windows.Controls.PasswordBox tb = sender as System.Windows.Controls.PasswordBox;
            IRecordingEvent ev_desc = CreateEvent(MicrosoftAgControlsConsts.TP_MicrosoftAgPasswordBoxNewTextEvent);
            ev_desc.SetDataString(MicrosoftAgControlsConsts.TP_MicrosoftAgPasswordBoxNewTextData, tb.Password);
            RecordEvent(ev_desc);
        }
    }
}
