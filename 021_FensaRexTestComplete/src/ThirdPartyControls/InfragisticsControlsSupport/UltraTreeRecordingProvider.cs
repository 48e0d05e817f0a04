/*
 * Turns tree node expand and collapse actions into recording events, reading the node and its
 * event arguments by reflection using member names. The constructor registers handlers for two
 * events named by string, each with its argument type and handler type names. Both handlers call
 * RecordExpandEvent, which builds the node's path with GetNodePathName and records it with an
 * expanded flag.
 */
using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;
using System;
using System.Collections;

namespace FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport
{
    public class UltraTreeRecordingProvider : EventHandlersList
    {
        public UltraTreeRecordingProvider()
        {
            RegisterEvent("AfterExpand", new EventHandler(this.OnAfterExpand), "Infragistics.Win.UltraWinTree.NodeEventArgs", "Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler");
            RegisterEvent("AfterCollapse", new EventHandler(this.OnAfterCollapse), "Infragistics.Win.UltraWinTree.NodeEventArgs", "Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler");
        }

        /// <summary>
        /// Walks up through Parent recursively until it is null and joins the names with "|", root
        /// first, so node "B" under root "A" gives "A|B". A name that is not a string is wrapped in
        /// brackets, so a value of 2 becomes "[2]".
        /// </summary>
        public Object GetNodePathName(Object node)
        {
            Object parent = node.GetType().GetProperty("ParentNodesCollection").GetValue(node, null);
            Object text = ControlItemsHelper.GetItemName(node, (IList)parent, "Text");
            if (text.GetType() != typeof(string))
            {
                text = "[" + text.ToString() + "]";
            }

            Object parentNode = node.GetType().GetProperty("Parent").GetValue(node, null);
            if (parentNode == null)
            {
                return text;
            }
            else
            {
                return GetNodePathName(parentNode) + "|" + text;
            }
        }

        private void RecordExpandEvent(object sender, EventArgs e, bool expand)
        {
            Object node = e.GetType().GetProperty("TreeNode").GetValue(e, null);
            Object hasNodes = node.GetType().GetProperty("HasNodes").GetValue(node, null);
            // Nodes without children are skipped, so expanding or collapsing a leaf records
            // nothing.
            if(!(bool)hasNodes)
                return;
 
            // Expand and collapse share one event type; the flag set below tells them apart.
            IRecordingEvent recEvent = CreateEvent(InfragisticsEventType.TP_InfragisticsUltraTree_AfterExpandEvent);
            recEvent.SetData(ControlEventData.CM_TreeView_ItemName, this.GetNodePathName(node));
            recEvent.SetData(ControlEventData.CM_TreeView_ItemExpanded, expand);        
            RecordEvent(recEvent);
        }       

        public void OnAfterExpand(object sender, EventArgs e)
        {
            RecordExpandEvent(sender, e, true);
        }      

        public void OnAfterCollapse(object sender, EventArgs e)
        {
            RecordExpandEvent(sender, e, false);
        }
    }  
}
