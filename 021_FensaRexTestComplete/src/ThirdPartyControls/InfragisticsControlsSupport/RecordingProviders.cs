/*
 * Recording providers for several Infragistics controls: each registers named events in its
 * constructor and turns each raised event into a recorded one via CreateEvent, SetData and
 * RecordEvent. The handlers are declared with EventArgs, while EventHandlersList binds them
 * through generated wrappers typed by the registered argument and delegate names. Each handler
 * therefore receives the control's actual argument object and reads members such as Button, Group,
 * Row or Tab from it by reflection. Because the wrapper swallows exceptions, a handler that fails
 * on a missing property or null value simply records nothing.
 */
using System;
using System.Collections;
using System.Reflection;
using System.ComponentModel;

using FensaRex.TestComplete.ControlsSupport;
using FensaRex.TestComplete.CustomControls;

namespace FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport
{
  public class UltraButtonRecordingProvider : EventHandlersList
  {     
    /// <summary>
    /// The two-argument RegisterEvent supplies System.EventArgs and System.EventHandler, which fits
    /// a plain Click event.
    /// </summary>
    public UltraButtonRecordingProvider()
    {
      RegisterEvent("Click", new EventHandler(OnClick));
    }

    public void OnClick(object sender, EventArgs e)
    {
      // No data is attached; the event type alone describes the click.
      RecordEvent(CreateEvent(InfragisticsEventType.TP_InfragisticsUltraButton_ClickEvent));
    }
  }

  public class UltraDropDownButtonRecordingProvider : EventHandlersList
  {
    public UltraDropDownButtonRecordingProvider()
    {
      RegisterEvent("Click", new EventHandler(OnClick));
      // DroppingDown takes a CancelEventHandler, so both type names are given explicitly; the
      // handler only records and leaves Cancel as it is.
      RegisterEvent("DroppingDown", new CancelEventHandler(OnDroppingDown),
        "System.ComponentModel.CancelEventArgs", 
        "System.ComponentModel.CancelEventHandler");
      RegisterEvent("ClosedUp", new EventHandler(OnClosedUp));
    }

    public void OnClick(object sender, EventArgs e)
    {
      RecordEvent(CreateEvent(InfragisticsEventType.TP_InfragisticsUltraDropDownButton_ClickEvent));
    }

    public void OnDroppingDown(object sender, CancelEventArgs e)
    {
      RecordEvent(CreateEvent(InfragisticsEventType.TP_InfragisticsUltraDropDownButton_DropDownEvent));
    }

    public void OnClosedUp(object sender, EventArgs e)
    {
      RecordEvent(CreateEvent(InfragisticsEventType.TP_InfragisticsUltraDropDownButton_ClosedUpEvent));
    }
  }  

  public class UltraEditorButtonsRecordingProvider : EventHandlersList
  {
    /// <summary>
    /// Ordinals 0 to 5 in this order; the spin handling compares the event's ButtonType, cast to
    /// int, against them, so this order must line up with the control's own values.
    /// </summary>
    private enum SpinButtonItem
    {
      PreviousItem,
      NextItem,
      PreviousPage,
      NextPage,
      First,
      Last
    };

    public UltraEditorButtonsRecordingProvider()
    {
      // Five distinct handler methods, three sharing EditorButtonEventArgs; the generator defines
      // one wrapper per method name and args type, so each gets its own.
      RegisterEvent("AfterEditorButtonCheckStateChanged", 
        new EventHandler(OnAfterEditorButtonCheckStateChanged),
        "Infragistics.Win.UltraWinEditors.EditorButtonEventArgs", 
        "Infragistics.Win.UltraWinEditors.EditorButtonEventHandler");
      RegisterEvent("AfterEditorButtonCloseUp", 
        new EventHandler(OnAfterEditorButtonCloseUp),
        "Infragistics.Win.UltraWinEditors.EditorButtonEventArgs", 
        "Infragistics.Win.UltraWinEditors.EditorButtonEventHandler");
      RegisterEvent("BeforeEditorButtonDropDown", 
        new EventHandler(OnBeforeEditorButtonDropDown),
        "Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs", 
        "Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventHandler");
      RegisterEvent("EditorButtonClick", 
        new EventHandler(OnEditorButtonClick),
        "Infragistics.Win.UltraWinEditors.EditorButtonEventArgs", 
        "Infragistics.Win.UltraWinEditors.EditorButtonEventHandler");
      RegisterEvent("EditorSpinButtonClick", 
        new EventHandler(OnEditorSpinButtonClick),
        "Infragistics.Win.UltraWinEditors.SpinButtonClickEventArgs", 
        "Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler");
    }

    public void OnAfterEditorButtonCheckStateChanged(object sender, EventArgs e)
    {
      // A null sender ends the handler without recording; the same check opens every handler in
      // this class.
      if (sender == null)
      {
        return;
      }      
      RecordButtonEvent(e, InfragisticsEventType.TP_InfragisticsUltraEditorButtons_AfterCheckStateChangedEvent);
    }

    public void OnAfterEditorButtonCloseUp(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      RecordButtonEvent(e, InfragisticsEventType.TP_InfragisticsUltraEditorButtons_AfterCloseUpEvent);
    }

    public void OnBeforeEditorButtonDropDown(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      RecordButtonEvent(e, InfragisticsEventType.TP_InfragisticsUltraEditorButtons_BeforeDropDownEvent);
    }

    public void OnEditorButtonClick(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      RecordButtonEvent(e, InfragisticsEventType.TP_InfragisticsUltraEditorButtons_ClickEvent);
    }

    public void OnEditorSpinButtonClick(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      RecordButtonEvent(e, InfragisticsEventType.TP_InfragisticsUltraEditorButtons_SpinEvent);
    }

    /// <summary>
    /// Builds one event carrying the button's identity string, then adds data chosen by event_type;
    /// close-up and drop-down events carry the identity alone.
    /// </summary>
    private void RecordButtonEvent(EventArgs event_args, Guid event_type)
    {
      IRecordingEvent recordingEvent = CreateEvent(event_type);
      
      object button = event_args.GetType().GetProperty("Button").GetValue(
        event_args, null);            
      // Identity is the full type name, a colon and GetHashCode, e.g. a button whose hash is 42
      // gives its type name followed by ":42".
      string hashCode = button.GetType().FullName + ":" + 
        button.GetHashCode().ToString();
      recordingEvent.SetData(InfragisticsEventData.TP_ClrObjectHashString, 
        hashCode);

      if (event_type == InfragisticsEventType.TP_InfragisticsUltraEditorButtons_ClickEvent)
      {
          int clickCount = 1;
          recordingEvent.SetData(InfragisticsEventData.TP_InfragisticsUltraEditorButtons_ClickCount, clickCount);
      }
      else if (event_type == InfragisticsEventType.TP_InfragisticsUltraEditorButtons_AfterCheckStateChangedEvent)
      {
          // The unboxing cast succeeds only if CheckState's value is an int or an int-backed enum;
          // otherwise it throws and the wrapper drops the event.
          int checkState = (int)button.GetType().GetProperty("CheckState").GetValue(
              button, null);
          recordingEvent.SetData(InfragisticsEventData.TP_InfragisticsUltraEditorButtons_CheckState, checkState);
      }
      else if (event_type == InfragisticsEventType.TP_InfragisticsUltraEditorButtons_SpinEvent)
      {
          int buttonType = (int)event_args.GetType().GetProperty("ButtonType").GetValue(
            event_args, null);
          // Next item, next page and last give 0; previous item, previous page and first give 1;
          // any other value also gives 0. For example ButtonType 3 (NextPage) yields 0 and 4
          // (First) yields 1.
          int spinDirection = buttonType == (int)SpinButtonItem.NextItem ||
            buttonType == (int)SpinButtonItem.NextPage ||
            buttonType == (int)SpinButtonItem.Last
            ? 0 : (buttonType == (int)SpinButtonItem.PreviousItem ||
              buttonType == (int)SpinButtonItem.PreviousPage ||
              buttonType == (int)SpinButtonItem.First
              ? 1 : 0);            
          recordingEvent.SetData(
            InfragisticsEventData.TP_InfragisticsUltraEditorButtons_SpinDirection, 
            spinDirection);
      }

      RecordEvent(recordingEvent);
    }
  }

  /// <summary>
  /// The three events share CancelableGroupEventArgs but use different delegate types, so each
  /// registration names its own handler type.
  /// </summary>
  public class UltraExplorerBarRecordingProvider : EventHandlersList
  {
    public UltraExplorerBarRecordingProvider()
    {
      RegisterEvent("GroupCollapsing", 
        new EventHandler(OnGroupCollapsing), 
        "Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs", 
        "Infragistics.Win.UltraWinExplorerBar.GroupCollapsingEventHandler");
      RegisterEvent("GroupExpanding", 
        new EventHandler(OnGroupExpanding),
        "Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs", 
        "Infragistics.Win.UltraWinExplorerBar.GroupExpandingEventHandler");
      RegisterEvent("SelectedGroupChanging", 
        new EventHandler(OnSelectedGroupChanging),
        "Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs", 
        "Infragistics.Win.UltraWinExplorerBar.SelectedGroupChangingEventHandler");
    }

    public void OnGroupCollapsing(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      // The group comes from the arguments' Group property, not from sender.
      object group = e.GetType().GetProperty("Group").GetValue(e, null);
      RecordExplorerBarEvent(group, InfragisticsEventType.TP_InfragisticsUltraExplorerBar_GroupCollapsingEvent);
    }

    public void OnGroupExpanding(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      object group = e.GetType().GetProperty("Group").GetValue(e, null);
      RecordExplorerBarEvent(group, InfragisticsEventType.TP_InfragisticsUltraExplorerBar_GroupExpandingEvent);
    }

    public void OnSelectedGroupChanging(object sender, EventArgs e)
    {
      if (sender == null)
      {
        return;
      }
      object group = e.GetType().GetProperty("Group").GetValue(e, null);
      RecordExplorerBarEvent(group, InfragisticsEventType.TP_InfragisticsUltraExplorerBar_SelectedGroupChangingEvent);
    }

    /// <summary>
    /// Attaches only the group's identity string, built like the editor button one: full type name,
    /// colon, hash code.
    /// </summary>
    private void RecordExplorerBarEvent(object source, Guid event_type)
    {      
      IRecordingEvent recordingEvent = CreateEvent(event_type);

      string hashCode = source.GetType().FullName + ":" + 
        source.GetHashCode().ToString();
      recordingEvent.SetData(InfragisticsEventData.TP_ClrObjectHashString, 
        hashCode);
      
      RecordEvent(recordingEvent);
    }
  }

  public class UltraGridRecordingProvider : EventHandlersList
  {
    public UltraGridRecordingProvider()
    {
      RegisterEvent("AfterRowExpanded",
        new EventHandler(OnRowExpanded), 
        "Infragistics.Win.UltraWinGrid.RowEventArgs", 
        "Infragistics.Win.UltraWinGrid.RowEventHandler");
      RegisterEvent("AfterRowCollapsed", 
        new EventHandler(OnRowCollapsed), 
        "Infragistics.Win.UltraWinGrid.RowEventArgs", 
        "Infragistics.Win.UltraWinGrid.RowEventHandler");
    }

    /// <summary>
    /// Expansion and collapse share the AfterRowExpanded event type; the row is identified by its
    /// Index, e.g. 2 for the third row, and the expand flag stored under TP_GridExpandState
    /// distinguishes the two.
    /// </summary>
    private void RecordExpandEvent(EventArgs e, bool expand)
    {
      object row = e.GetType().GetProperty("Row").GetValue(e, null);
      object rowIndex = row.GetType().GetProperty("Index").GetValue(row, null);
      IRecordingEvent recordingEvent = CreateEvent(InfragisticsEventType.TP_InfragisticsUltraGrid_AfterRowExpandedEvent);
      recordingEvent.SetData(ControlEventData.CM_GridView_RowName, rowIndex);
      recordingEvent.SetData(InfragisticsEventData.TP_GridExpandState, expand);
      RecordEvent(recordingEvent);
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

  public class UltraTabControlRecordingProvider : EventHandlersList
  {
    public UltraTabControlRecordingProvider()
    {
      RegisterEvent("ActiveTabChanged", new EventHandler(OnActiveTabChanged),
        "Infragistics.Win.UltraWinTabControl.ActiveTabChangedEventArgs",
        "Infragistics.Win.UltraWinTabControl.ActiveTabChangedEventHandler");
      RegisterEvent("TabClosed", new EventHandler(OnTabClosed),
        "Infragistics.Win.UltraWinTabControl.TabClosedEventArgs",
        "Infragistics.Win.UltraWinTabControl.TabClosedEventHandler");
    }

    /// <summary>
    /// The tab is named by its Text when that is unique ignoring case, otherwise by its position in
    /// the sender's Tabs collection, which must be castable to IList.
    /// </summary>
    public void OnActiveTabChanged(object sender, EventArgs e)
    {
      object tab = e.GetType().GetProperty("Tab").GetValue(e, null);
      IList items_list = (IList)sender.GetType().GetProperty("Tabs").
        GetValue(sender, null);     
      object item_name = ControlItemsHelper.GetItemName(tab, 
          items_list, "Text");

      IRecordingEvent recordingEvent = CreateEvent(InfragisticsEventType.TP_InfragisticsUltraTabControl_ActiveTabChangedEvent);
      recordingEvent.SetData(ControlEventData.CM_TabControl_TabName, item_name);
      RecordEvent(recordingEvent);
    }

    /// <summary>
    /// Names the closed tab exactly as OnActiveTabChanged does, using the Tabs collection as it
    /// stands when the event is raised.
    /// </summary>
    public void OnTabClosed(object sender, EventArgs e)
    {
      object tab = e.GetType().GetProperty("Tab").GetValue(e, null);
      IList items_list = (IList)sender.GetType().GetProperty("Tabs").
        GetValue(sender, null);     
      object item_name = ControlItemsHelper.GetItemName(tab, 
          items_list, "Text");

      IRecordingEvent recordingEvent = CreateEvent(InfragisticsEventType.TP_InfragisticsUltraTabControl_TabClosedEvent);
      recordingEvent.SetData(ControlEventData.CM_TabControl_TabName, item_name);
      RecordEvent(recordingEvent);
    }
  }
}
