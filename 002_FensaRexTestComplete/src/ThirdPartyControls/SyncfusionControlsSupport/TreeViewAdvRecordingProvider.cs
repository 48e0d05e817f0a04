/*
 * Records expand, collapse, click and double-click actions on a tree control as recording events,
 * reading every value by reflection instead of through compiled types. Each handler creates an
 * event of the matching type and fills the item name, which is the node's full path with the
 * tree's own separator turned into "|", before passing it to RecordEvent. Clicks go through
 * InternalClickHandler, which finds the node under the mouse, may add an offset inside that node,
 * and decides whether anything is recorded at all.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport
{
	public class TreeViewAdvRecordingProvider : EventHandlersList
	{
		/// <summary>
		/// Expand and collapse are registered with the type names of their argument and handler
		/// types, while click and double-click pass only the event name and handler.
		/// </summary>
		public TreeViewAdvRecordingProvider()
		{
			RegisterEvent("BeforeExpand", new EventHandler(OnBeforeExpand), "Syncfusion.Windows.Forms.Tools.TreeViewAdvCancelableNodeEventArgs", "Syncfusion.Windows.Forms.Tools.TreeViewAdvCancelableNodeEventHandler");
			RegisterEvent("BeforeCollapse", new EventHandler(OnBeforeCollapse), "Syncfusion.Windows.Forms.Tools.TreeViewAdvCancelableNodeEventArgs", "Syncfusion.Windows.Forms.Tools.TreeViewAdvCancelableNodeEventHandler");
			RegisterEvent("Click", new EventHandler(OnClick));
			RegisterEvent("DoubleClick", new EventHandler(OnDoubleClick));
		}

		/// <summary>
		/// Records an expand step with ItemExpanded set to true; the collapse handler below repeats
		/// these steps and differs only in passing false.
		/// </summary>
		public void OnBeforeExpand(Object sender, EventArgs e)
		{
			if (sender != null)
			{
				IRecordingEvent recordingEvent;
				recordingEvent = CreateEvent(ControlEventType.CM_TreeView_ExpandItem_Event);
				recordingEvent.SetData(ControlEventData.CM_TreeView_ItemExpanded, true);
				// read node name
				Type expandArgsType = e.GetType();
				PropertyInfo prop = expandArgsType.GetProperty("Node");
				object node = prop.GetValue(e, null);
				Type nodeType = node.GetType();
				prop = nodeType.GetProperty("FullPath");
				object fullPath = prop.GetValue(node, null);
				// read tree view path separator
				Type treeType = sender.GetType();
				string nodePath = (string)fullPath;
				prop = treeType.GetProperty("PathSeparator");
				object pathSeparator = prop.GetValue(sender, null);
				string separator = (string)pathSeparator;
				// save item text
				string itemName = nodePath.Replace(separator, "|");
				recordingEvent.SetData(ControlEventData.CM_TreeView_ItemName, itemName);
				RecordEvent(recordingEvent); 
			}
		}

		public void OnBeforeCollapse(Object sender, EventArgs e)
		{
			if (sender != null)
			{
				IRecordingEvent recordingEvent;
				// Collapse records the expand event type as well; the ItemExpanded value of false
				// is the only thing that marks it as a collapse.
				recordingEvent = CreateEvent(ControlEventType.CM_TreeView_ExpandItem_Event);
				recordingEvent.SetData(ControlEventData.CM_TreeView_ItemExpanded, false);
				// read node name
				Type expandArgsType = e.GetType();
				PropertyInfo prop = expandArgsType.GetProperty("Node");
				object node = prop.GetValue(e, null);
				Type nodeType = node.GetType();
				prop = nodeType.GetProperty("FullPath");
				object fullPath = prop.GetValue(node, null);
				// read tree view path separator
				Type treeType = sender.GetType();
				string nodePath = (string)fullPath;
				prop = treeType.GetProperty("PathSeparator");
				object pathSeparator = prop.GetValue(sender, null);
				string separator = (string)pathSeparator;
				// save item text
				string itemName = nodePath.Replace(separator, "|");
				recordingEvent.SetData(ControlEventData.CM_TreeView_ItemName, itemName);
				RecordEvent(recordingEvent); 
			}
		}

		/// <summary>
		/// Fills the item name and, for nodes holding a check box, option button or custom control,
		/// the click offset inside the node. Returns false when no node is at the click point.
		/// </summary>
		private bool InternalClickHandler(IRecordingEvent recordingEvent, Object sender, EventArgs e)
		{
			// read X,Y
			Type argsType = e.GetType();
			PropertyInfo prop;
			prop = argsType.GetProperty("X");
			object x = prop.GetValue(e, null);
			prop = argsType.GetProperty("Y");
			object y = prop.GetValue(e, null);

			Type senderType = sender.GetType();
			object[] indexes = {1, 1};
			// The two boxed ints give an array of two Int32 types, which selects the
			// GetNodeAtPoint overload that takes two int coordinates.
			Type[] paramTypes = Type.GetTypeArray(indexes);
			MethodInfo method = senderType.GetMethod("GetNodeAtPoint", paramTypes);
			object[] parameters = {x, y};
			object node = method.Invoke(sender, parameters);
			// No node at the point means the click landed on empty space, and the caller then
			// records nothing.
			if (node == null)
				return false;

			Type nodeType = node.GetType();
			prop = nodeType.GetProperty("Bounds");
			object bounds = prop.GetValue(node, null);
			Type boundsType = bounds.GetType();
			prop = boundsType.GetProperty("Left");
			object left = prop.GetValue(bounds, null);
			prop = boundsType.GetProperty("Top");
			object top = prop.GetValue(bounds, null);
			
			PropertyInfo showCheckBoxProp = nodeType.GetProperty("ShowCheckBox");
			PropertyInfo showOptionButtonProp = nodeType.GetProperty("ShowOptionButton");
			PropertyInfo customControlProp = nodeType.GetProperty("CustomControl");

			object check = showCheckBoxProp.GetValue(node, null);
			object option = showOptionButtonProp.GetValue(node, null);
			object customControl = customControlProp.GetValue(node, null);

			// Only nodes with a check box, option button or custom control get an offset, and
			// plain nodes carry just the name. Example: a click at (50, 30) on a node whose bounds
			// start at (20, 24) stores X 30 and Y 6.
			if ((bool)check || (bool)option || customControl != null)
			{
				int dx = (int)x - (int)left;
				int dy = (int)y - (int)top;
				recordingEvent.SetData(ControlEventData.CM_TreeView_ItemX, dx);
				recordingEvent.SetData(ControlEventData.CM_TreeView_ItemY, dy);
			}

			PropertyInfo pathSeparatorProp = senderType.GetProperty("PathSeparator");
			object pathSeparator = pathSeparatorProp.GetValue(sender, null);
			string separator = (string)pathSeparator;
			prop = nodeType.GetProperty("FullPath");
			object fullPath = prop.GetValue(node, null);
			string nodePath = (string)fullPath;
			string itemName = nodePath.Replace(separator, "|");
			recordingEvent.SetData(ControlEventData.CM_TreeView_ItemName, itemName);
			return true;
		}
		
		public void OnClick(Object sender, EventArgs e)
		{
			// The MouseEventArgs check makes sure the X and Y properties that InternalClickHandler
			// reads by reflection exist on the argument.
			if ((sender != null) && (e is MouseEventArgs))
			{
				IRecordingEvent recordingEvent;
				recordingEvent = CreateEvent(ControlEventType.CM_TreeView_ClickItem_Event);
				if (InternalClickHandler(recordingEvent, sender, e))
					RecordEvent(recordingEvent);
			}
		}

		public void OnDoubleClick(Object sender, EventArgs e)
		{
			// Same steps as OnClick, differing only in the double-click event type.
			if ((sender != null) && (e is MouseEventArgs))
			{
				IRecordingEvent recordingEvent;
				recordingEvent = CreateEvent(ControlEventType.CM_TreeView_DblClickItem_Event);
				if (InternalClickHandler(recordingEvent, sender, e))
					RecordEvent(recordingEvent);
			}
		}
	}
}
