/*
 * Records the opening and closing of a multi-column combo box's drop-down as events with no data.
 * DropDownOpened uses the default registration, and DropDownClosed is bridged to
 * RadPopupClosedEventHandler by the generated wrapper.
 */
using System;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport
{
    /// <summary>
    /// Provides recording provider for MultiColumnComboBox.
    /// </summary>
    public class RadMultiColumnComboBoxRecordingProvider : EventHandlersList
    {
        /// <summary>
        /// Creates an instance of the provider.
        /// </summary>
        public RadMultiColumnComboBoxRecordingProvider()
            : base()
        {
            RegisterEvent("DropDownOpened", new EventHandler(OnDropDown));
            // The wrapper method takes RadPopupClosedEventArgs and passes it on to OnCloseUp's
            // EventArgs parameter.
            RegisterEvent("DropDownClosed", new EventHandler( OnCloseUp), "Telerik.WinControls.UI.RadPopupClosedEventArgs", "Telerik.WinControls.UI.RadPopupClosedEventHandler");
        }

        #region Event handlers
        /// <summary>
        /// These events carry no data, and they differ from the plain combo box's events only by
        /// their identifiers.
        /// </summary>
        public void OnDropDown(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadMultiColumnComboBoxDropDownEvent);
            RecordEvent(evt);
        }

        public void OnCloseUp(Object sender, EventArgs e)
        {
            IRecordingEvent evt = CreateEvent(ControlEventType.TP_TelerikRadMultiColumnComboBoxCloseUpEvent);
            RecordEvent(evt);
        }
        #endregion
    }
}
