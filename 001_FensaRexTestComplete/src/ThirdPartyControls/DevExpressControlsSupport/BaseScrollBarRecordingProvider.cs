using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    /// <summary>
    /// Provides serialization of scrollbar events.
    /// </summary>
    /// <seealso cref="DevExpressControlsConsts"/>
    public class BaseScrollBarRecordingProvider : BaseControlRecordingProvider
    {
        /// <summary>
        /// Initializes an instance of the BaseScrollBarRecordingProvider class using
        /// the RegisterEvent method defined in the EventHandlersList class.
        /// </summary>
        public BaseScrollBarRecordingProvider() : base()
        {
            // Registered with the plain EventHandler; the generated proxy accepts ScrollEventArgs
            // and forwards it, hence the cast in OnScroll.
            RegisterEvent("Scroll", new EventHandler(OnScroll), "System.Windows.Forms.ScrollEventArgs", "System.Windows.Forms.ScrollEventHandler");
        }

        /// <summary>
        /// Called when the "Scroll" event fires.
        /// </summary>
        /// <param name="sender">the sender control.</param>
        /// <param name="e">the event arguments.</param>
        public void OnScroll(object sender, EventArgs e)
        {
            // Records the scroll bar position taken from the event arguments.
            IRecordingEvent eventObject = CreateEvent(DevExpressControlsConsts.TP_DevExpressScrollBar_ScrollEvent);
            // The cast requires e to be a ScrollEventArgs, which holds as long as the registration
            // above names that type.
            eventObject.SetData(ControlEventData.CM_ScrollBar_Position, ((System.Windows.Forms.ScrollEventArgs)e).NewValue);
            RecordEvent(eventObject);
        }

    }
}
