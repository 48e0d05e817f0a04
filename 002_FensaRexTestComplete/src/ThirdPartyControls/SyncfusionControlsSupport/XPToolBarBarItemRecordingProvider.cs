/*
 * Records check-state changes of toolbar items by hooking the PropertyChanged event of each item
 * on the bar that owns the given control. AttachToControlEvents wraps the handler into the
 * property-changed delegate type, copies the bar's item list and adds the wrapped handler to each
 * item. DetachFromControlEvents removes that same delegate from the copied items, so it needs
 * Attach to have run first. OnPropertyChanged records only changes of Checked and skips drop-down
 * items.
 */
using System;
using System.Collections;
using System.Reflection;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.ControlsSupport;

namespace FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport
{
	public class XPToolBarBarItemRecordingProvider : EventHandlersList
	{
		/// <summary>
		/// Starts as a plain EventHandler; AttachToControlEvents replaces it with the wrapped
		/// delegate, and detaching must reuse that delegate because a handler is removed only by
		/// the delegate that was added.
		/// </summary>
		Delegate m_handler;

		private ArrayList m_items_list;

		public XPToolBarBarItemRecordingProvider()
		{
			m_handler = new EventHandler(OnPropertyChanged);
		}

		public void OnPropertyChanged(Object sender, EventArgs e)
		{
			if (sender != null)
			{
				// Checked is read on every change, so the sender must have a Checked property even
				// when some other property changed.
				object prop = e.GetType().GetProperty("PropertyName").GetValue(e, null);
				object check = sender.GetType().GetProperty("Checked").GetValue(sender, null);

				if(prop == null || check == null)
					return;

				if ((string)prop == "Checked")
				{
					// lets check that it is a DropDownItem - may be derived from this class
					// and we should skip the event in that case
					Type dropDownItemType = RecordingProviderHelpers.FindType("Syncfusion.Windows.Forms.Tools.XPMenus.DropDownBarItem");
					if(dropDownItemType != null)
					{
						// Drop-down items and any class derived from them are skipped, so only
						// other bar items produce a check event.
						if (sender.GetType().IsSubclassOf(dropDownItemType) || sender.GetType() == dropDownItemType)
						{
							return;
						}
					}

					IRecordingEvent recordingEvent;
					recordingEvent = CreateEvent(SyncfusionControlsConsts.TP_SyncfusionXPToolBarItemCheckStateChanged);
					recordingEvent.SetData(ControlEventData.CM_Bar_ItemChecked, check);
					RecordEvent(recordingEvent); 
				}
			}
		}

		public override void AttachToControlEvents(object control)
		{
			Type controlType = control.GetType();
			PropertyInfo barProp = controlType.GetProperty("Bar");
			object ownerBar = barProp.GetValue(control, null);

			Type barType = ownerBar.GetType();
			PropertyInfo itemsProp = barType.GetProperty("Items");
			object items = itemsProp.GetValue(ownerBar, null);

			Type changeEventArgsType = FindType("Syncfusion.ComponentModel.SyncfusionPropertyChangedEventArgs");
			Type changedEventType = FindType("Syncfusion.ComponentModel.SyncfusionPropertyChangedEventHandler");

			HandlerWrappers.CreateDelegateWrapper(m_handler, changeEventArgsType);

			m_handler = HandlerWrappers.WrapDelegate(m_handler, changeEventArgsType, changedEventType);

			// A copy of the list is kept so detaching removes the handler from the same items it
			// was added to, also when the bar's items change meanwhile.
			m_items_list = (ArrayList)((ArrayList)items).Clone();
			for(int i = 0; i < m_items_list.Count; i++)
			{
				m_items_list[i].GetType().GetEvent("PropertyChanged").AddEventHandler(m_items_list[i], m_handler);
			}
		}

		public override void DetachFromControlEvents()
		{	
			for(int i = 0; i < m_items_list.Count; i++)
			{
				// Removes the handler from the copied items rather than the bar's current list, so
				// items added to the bar after attaching are left untouched.
				m_items_list[i].GetType().GetEvent("PropertyChanged").RemoveEventHandler(m_items_list[i], m_handler);
			}
		}
	}
}
