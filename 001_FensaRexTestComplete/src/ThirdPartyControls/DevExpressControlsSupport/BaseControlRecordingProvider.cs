using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    /// <summary>
    /// Base class for all recording providers for DevExpress controls.
    /// </summary>
    public class BaseControlRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Initializes internal structures.
        /// </summary>
        public BaseControlRecordingProvider()
            : base()
        {
            // nothing to initialize here
        }

        /// <summary>
        /// Get the selected control.
        /// </summary>
        /// <returns>The control the provider is attached to.</returns>
        protected object GetControl()
        {
            // Null before AttachToControlEvents and after DetachFromControlEvents.
            return control;
        }

        /// <summary>
        /// Used to attach event handlers to the control.
        /// </summary>
        /// <param name="control">the source control.</param>
        public override void AttachToControlEvents(object control)
        {
            // Stored before the base attaches handlers, so GetControl works if an event fires
            // during attachment.
            this.control = control;
            base.AttachToControlEvents(control);
        }
        /// <summary>
        /// Removes the event handlers from the control.
        /// </summary>
        public override void DetachFromControlEvents()
        {
            base.DetachFromControlEvents();

            // Cleared only after handlers are removed, so no handler sees a null control while
            // still attached.
            control = null;
        }

        private object control = null;
    }
}
