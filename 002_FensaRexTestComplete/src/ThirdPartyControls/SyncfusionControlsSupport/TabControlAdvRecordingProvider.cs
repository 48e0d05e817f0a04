/*
 * Records tab closes by hooking the Closing event of each page in the control's TabPages, rather
 * than registering events with the base class. Attaching wraps OnClosing through the shared
 * generator for the TabPageAdvClosingEventArgs and TabPageAdvClosingEventHandler types. OnClosing
 * then records the closing page's index in TabPages.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Reflection;
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ThirdPartyControls;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport {
    public class TabControlAdvRecordingProvider : EventHandlersList {
        /// <summary>
        /// Starts as a plain EventHandler, and attaching replaces it with the wrapped delegate,
        /// which detaching must remove as the same instance.
        /// </summary>
        private Delegate m_handler;
        private ArrayList m_items_list;
        /// <summary>
        /// Set on attach and read by OnClosing, so closings are handled only after
        /// AttachToControlEvents.
        /// </summary>
        private object m_control;
        public TabControlAdvRecordingProvider(): base() {
            this.m_handler = new EventHandler(this.OnClosing);
        }

        public void OnClosing(object sender, System.EventArgs e) {
            if(sender != null) {
                Type control_type = this.m_control.GetType();
                PropertyInfo tabPagesPi = control_type.GetProperty("TabPages");
                object tabPagesPiResObj = tabPagesPi.GetValue(this.m_control, null);
                Type tabPagesType = tabPagesPiResObj.GetType();
                // sender is the closing page; IndexOf is chosen by its TabPageAdv parameter type,
                // and the index is stored under the TabName key.
                object indexOfRes = tabPagesType.GetMethod("IndexOf", new Type[] {RecordingProviderHelpers.FindType("Syncfusion.Windows.Forms.Tools.TabPageAdv")}).Invoke(tabPagesPiResObj, new object[] {sender});
                IRecordingEvent rec_event = CreateEvent(ControlEventType.CM_ClosableTabControl_CloseTab_Event);
                rec_event.SetData(ControlEventData.CM_TabControl_TabName, indexOfRes);
                this.RecordEvent(rec_event);
            }
        }

        public override void AttachToControlEvents(object control) {
            this.m_control = control;
            Type control_type = this.m_control.GetType();
            PropertyInfo tabPagesPi = control_type.GetProperty("TabPages");
            object tabPagesPiResObj = tabPagesPi.GetValue(this.m_control, null);

            Type pageListEventArgs = FindType("Syncfusion.Windows.Forms.Tools.TabPageAdvClosingEventArgs");
            Type pageListEventHandler = FindType("Syncfusion.Windows.Forms.Tools.TabPageAdvClosingEventHandler");
            HandlerWrappers.CreateDelegateWrapper(this.m_handler, pageListEventArgs);
            // The wrapper method must be defined before WrapDelegate bakes the listener type.
            this.m_handler = HandlerWrappers.WrapDelegate(this.m_handler, pageListEventArgs, pageListEventHandler);

            // TabPages must be an ArrayList, or this cast throws.
            this.m_items_list = (ArrayList)tabPagesPiResObj;

            // Only pages present now are hooked, so pages added later close without being
            // recorded.
            for(int i = 0; i < this.m_items_list.Count; i++) {
                Type obj_type = this.m_items_list[i].GetType();
                EventInfo ei = obj_type.GetEvent("Closing");
                ei.AddEventHandler(this.m_items_list[i], this.m_handler);
            }
        }
        public override void DetachFromControlEvents() {
            // Removes the handler from the pages captured on attach, so AttachToControlEvents must
            // have run first.
            for(int i = 0; i < this.m_items_list.Count; i++) {
                this.m_items_list[i].GetType().GetEvent("Closing").RemoveEventHandler(this.m_items_list[i], this.m_handler);
            }
        }
    }
}
