/*
 * Records a tree list's node expand and collapse as events of two fixed types. The constructor
 * subscribes one handler to each of the BeforeExpand and BeforeCollapse events, naming each
 * event's args and handler types only as strings. Each handler then creates an event of its own
 * type and records it, without reading the event args.
 */
using System;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    public class XtraTreeListRecordingProvider : BaseControlRecordingProvider
    {
        public XtraTreeListRecordingProvider()
        {
            // Each event name is paired with the handler that records that event's own type, so
            // the two registrations can't share a handler.
            RegisterEvent("BeforeExpand", new EventHandler(OnBeforeExpand), "DevExpress.XtraTreeList.BeforeExpandEventArgs", "DevExpress.XtraTreeList.BeforeExpandEventHandler");
            RegisterEvent("BeforeCollapse", new EventHandler(OnBeforeCollapse), "DevExpress.XtraTreeList.BeforeCollapseEventArgs", "DevExpress.XtraTreeList.BeforeCollapseEventHandler");
        }

        public void OnBeforeExpand(object sender, EventArgs e)
        {
            // A null sender records nothing. The recorded event carries no node data.
            if(sender != null)
                RecordEvent(CreateEvent(DevExpressControlsConsts.TP_DevExpressTreeListBeforeExpandNode));
        }

        public void OnBeforeCollapse(object sender, EventArgs e)
        {
            if(sender != null)
                RecordEvent(CreateEvent(DevExpressControlsConsts.TP_DevExpressTreeListBeforeCollapseNode));
        }

    }
}
