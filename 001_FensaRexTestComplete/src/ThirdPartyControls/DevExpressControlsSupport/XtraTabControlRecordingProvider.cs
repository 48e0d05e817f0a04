/*
 * Records a selected-page change on an XtraTab control as a tab-name event. The constructor
 * subscribes the handler by event and type names; the handler reads the new page from the event
 * args, turns it into a name through a pages collection wrapping the current control, and records
 * that name.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
    public class XtraTabControlRecordingProvider : BaseControlRecordingProvider
    {
        public XtraTabControlRecordingProvider()
        {
            RegisterEvent("SelectedPageChanged", new EventHandler(OnSelectedPageChanged), "DevExpress.XtraTab.TabPageChangedEventArgs", "DevExpress.XtraTab.TabPageChangedEventHandler");
        }

        public void OnSelectedPageChanged(object sender, EventArgs e)
        {
            // The args arrive typed only as EventArgs, so "Page" is read by reflection; if it is
            // absent or null, nothing is recorded.
            PropertyInfo pageProp = e.GetType().GetProperty("Page");
            if (pageProp == null)
                return;
            object page = pageProp.GetValue(e, null);
            if(page == null)
                return;
            XtraTabControlPagesCollection collection = XtraTabControlPagesCollection.CreateInstance(GetControl());
            // The page's name (its caption, or its index where the caption is empty or not
            // unique) is what gets recorded, not the page object itself.
            object pageName = collection.GetPageName(page);
            var recEvent = CreateEvent(DevExpressControlsConsts.TP_DevExpressXtraTabControl_SelectedPageChanged);
            recEvent.SetData(FensaRex.TestComplete.ControlsSupport.ControlEventData.CM_TabControl_TabName, pageName);
            RecordEvent(recEvent);
        }
    }
}
