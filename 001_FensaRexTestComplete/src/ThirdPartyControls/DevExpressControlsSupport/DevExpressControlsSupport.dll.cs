using System;
using System.Windows.Forms;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    public class XtraTabControlRecordingProvider : BaseControlRecordingProvider
    {
        public XtraTabControlRecordingProvider()
        {
            // The suite's args and handler types are named only as strings, so this class never
            // refers to them directly.
            RegisterEvent("SelectedPageChanged", new EventHandler(OnSelectedPageChanged), "DevExpress.XtraTab.TabPageChangedEventArgs", "DevExpress.XtraTab.TabPageChangedEventHandler");
        }

        public void OnSelectedPageChanged(object sender, EventArgs e)
        {
            // The event arrives typed as plain EventArgs, so Page is looked up by reflection. If
            // the args type has no such property, or the page is null, nothing is recorded.
            PropertyInfo pageProp = e.GetType().GetProperty("Page");
            if (pageProp == null)
                return;
            object page = pageProp.GetValue(e, null);
            if(page == null)
                return;
            XtraTabControlPagesCollection collection = XtraTabControlPagesCollection.CreateInstance(GetControl());
            // The page's index from the control's collection is what gets recorded, not the page
            // object itself, even though the data key is the tab-name slot.
            object index = collection.GetPageIndex(page);
            var recEvent = CreateEvent(DevExpressControlsConsts.TP_DevExpressXtraTabControl_SelectedPageChanged);
            recEvent.SetData(FensaRex.TestComplete.ControlsSupport.ControlEventData.CM_TabControl_TabName, index);
            RecordEvent(recEvent);
        }
    }

    public class XtraTreeListRecordingProvider : BaseControlRecordingProvider
    {
        public XtraTreeListRecordingProvider()
        {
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
