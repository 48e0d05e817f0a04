/*
 * Turns data grid record expand and collapse into recording events. The constructor registers two
 * events by name, giving the generic handler type name for each. Both handlers call
 * RecordExpandEvent with a flag, and it records the record's Index as the row name together with
 * that expand state.
 */
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;
using System;

namespace FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport
{
    public class XamDataGridRecordingProvider : EventHandlersList
    {
        public XamDataGridRecordingProvider()
        {
            RegisterEvent("RecordExpanded", new EventHandler(this.OnRowExpanded),
                "Infragistics.Windows.DataPresenter.Events.RecordExpandedEventArgs",
                "System.EventHandler`1<Infragistics.Windows.DataPresenter.Events.RecordExpandedEventArgs>");
            RegisterEvent("RecordCollapsed", new EventHandler(this.OnRowCollapsed),
                "Infragistics.Windows.DataPresenter.Events.RecordCollapsedEventArgs",
                "System.EventHandler`1<Infragistics.Windows.DataPresenter.Events.RecordCollapsedEventArgs>");
        }

        /// <summary>
        /// The row is identified only by its Index, read by reflection from the event's Record, and
        /// the sender is ignored.
        /// </summary>
        private void RecordExpandEvent(EventArgs e, bool expand)
        {
            Object record = e.GetType().GetProperty("Record").GetValue(e, null);
            Object index = record.GetType().GetProperty("Index").GetValue(record, null);

            // One event type covers both directions; the expand state stored next tells them
            // apart.
            IRecordingEvent recEvent = CreateEvent(InfragisticsEventType.TP_InfragisticsXamDataGrid_RecordExpandedEvent);
            recEvent.SetData(ControlEventData.CM_GridView_RowName, index);
            recEvent.SetData(InfragisticsEventData.TP_GridExpandState, expand);
            RecordEvent(recEvent);
         }

        public void OnRowExpanded(object sender, EventArgs e)
        {
            RecordExpandEvent(e, true);
        }

        public void OnRowCollapsed(object sender, EventArgs e)
        {
            RecordExpandEvent(e, false);
        }
    }
}
