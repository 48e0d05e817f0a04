/*
 * Records the opening and closing of a combo box's drop-down as events with no data.
 * DropDownOpened uses the default EventArgs registration, while DropDownClosed is bridged to the
 * control's RadPopupClosedEventHandler by the base class's generated wrapper.
 */
using System;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for RadComboBox.
    /// </summary>
    public class RadComboBoxRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadComboBoxRecordingProvider()
            : base()
        {
            RegisterEvent("DropDownOpened", new EventHandler(OnDropDown));
            // OnCloseUp keeps an EventArgs parameter; the wrapper passes the
            // RadPopupClosedEventArgs object, which must derive from EventArgs.
            RegisterEvent("DropDownClosed", new EventHandler( OnCloseUp), "Telerik.WinControls.UI.RadPopupClosedEventArgs", "Telerik.WinControls.UI.RadPopupClosedEventHandler");
        }

        #region Event handlers
        /// <summary>
        /// Only the kind of event is recorded; neither the sender nor the arguments are read.
        /// </summary>
        public void OnDropDown(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadComboBoxDropDownEvent);
            RecordEvent(evt);
        }

        public void OnCloseUp(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadComboBoxCloseUpEvent);
            RecordEvent(evt);
        }
        #endregion
    }
}
