// Does the test tool's part for recording and actions providers: creates a real control, creates
// the provider by its parameterless constructor, initializes it the way the host does, changes the
// control and prints what was recorded, then disposes it.
//   mono RecordingHostExample.exe [scenario ...]   (no scenario: all of them)
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.RecordingHost;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpressSupport = FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport;
using Syncfusion.Windows.Forms.Tools;
using SyncfusionSupport = FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport;
using Telerik.WinControls.UI;
using TelerikSupport = FensaRex.TestComplete.ThirdPartyControls.TelerikControlsSupport;
using Infragistics.Win.UltraWinEditors;
using InfragisticsSupport = FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport;
using MicrosoftSupport = FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport;

public static class Scenarios
{
    /// <summary>Attaches the provider to the control, changes the control and disposes the provider.</summary>
    static void Record<TControl>(Host host, BaseRecordingProvider provider, TControl control, params Action<TControl>[] changes)
    {
        // If AttachRecording returns false, no change is made and the provider isn't disposed.
        if (host.AttachRecording(provider, control))
        {
            foreach (var change in changes) change(control);
            host.DisposeRecording(provider);
        }
    }

    /// <summary>Raises the control's Click or DoubleClick the way WinForms does for a left mouse click at the point.</summary>
    static void Mouse(Control control, string method, int x, int y) =>
        typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, method == "OnDoubleClick" ? 2 : 1, x, y, 0) });

    /// <summary>
    /// Maps each scenario name to its action. Main runs the names given on the command line, or
    /// every key when none are given.
    /// </summary>
    public static readonly Dictionary<string, Action<Host>> All = new Dictionary<string, Action<Host>>
    {
        ["CheckBox"] = host =>
        {
            // ThreeState must be true for Indeterminate to be a valid state. The three changes
            // cycle through every CheckState.
            Record(host, new MicrosoftSupport.CheckBoxRecordingProvider(), new CheckBox { ThreeState = true },
                c => c.CheckState = CheckState.Checked, c => c.CheckState = CheckState.Indeterminate, c => c.CheckState = CheckState.Unchecked);
            // A RadioButton with no changes, so this only attaches the checkbox provider to it and
            // disposes it.
            Record(host, new MicrosoftSupport.CheckBoxRecordingProvider(), new RadioButton());
        },
        ["NumericUpDown"] = host => Record(host, new MicrosoftSupport.NumericUpDownRecordingProvider(), new NumericUpDown(), c => c.Value = 42),
        ["DomainUpDown"] = host => Record(host, new MicrosoftSupport.DomainUpDownRecordingProvider(), new DomainUpDown { Items = { "Red", "Green" } }, c => c.SelectedIndex = 1),
        ["RadioButtonActions"] = host =>
        {
            var radio = new RadioButton();
            var provider = new MicrosoftSupport.RadioButtonActionsProvider();
            // The provider's "wChecked" member is read, set to true, then read again next to the
            // radio button's Checked.
            host.AttachActions(provider, radio);
            Console.WriteLine("wChecked = " + host.GetMember(provider, "wChecked"));
            host.SetMember(provider, "wChecked", true);
            Console.WriteLine("wChecked = " + host.GetMember(provider, "wChecked") + ", RadioButton.Checked = " + radio.Checked);
            host.DisposeActions(provider);
        },
        ["Sdk"] = host =>
        {
            var provider = new SampleRecordingProvider();
            host.AttachRecording(provider, new Button());
            provider.RecordAll();
            // Recording is switched off only around one RecordMethodCall to print its result, then
            // switched back on before disposal.
            host.Recording = false;
            Console.WriteLine("RecordMethodCall while not recording: " + provider.RecordMethodCall("Open"));
            host.Recording = true;
            host.DisposeRecording(provider);
            var actions = new SampleActionsProvider();
            host.AttachActions(actions, new Button());
            actions.Act();
            host.DisposeActions(actions);
        },
        ["DevExpress.CheckEdit"] = host => Record(host, new DevExpressSupport.CheckEditRecordingProvider(), new CheckEdit(),
            c => c.CheckState = CheckState.Checked, c => c.CheckState = CheckState.Indeterminate),
        ["DevExpress.CheckedListBoxControl"] = host => Record(host, new DevExpressSupport.CheckedListBoxControlRecordingProvider(), new CheckedListBoxControl(),
            c => c.SetItemCheckState(2, CheckState.Checked), c => c.SetItemCheckState(2, CheckState.Unchecked)),
        ["DevExpress.PopupBaseEdit"] = host => Record(host, new DevExpressSupport.PopupBaseEditRecordingProvider(), new DateEdit(),
            c => c.ShowPopup(), c => c.ClosePopup(PopupCloseMode.Cancel), c => c.ShowPopup(), c => c.ClosePopup(PopupCloseMode.ButtonClick)),
        ["DevExpress.DateEdit"] = host => Record(host, new DevExpressSupport.DateEditRecordingProvider(), new DateEdit(), c => c.DateTime = new DateTime(2026, 12, 24)),
        ["DevExpress.SpinEdit"] = host => Record(host, new DevExpressSupport.SpinEditRecordingProvider(), new SpinEdit(), c => c.Value = 12.5m),
        ["DevExpress.TimeEdit"] = host => Record(host, new DevExpressSupport.TimeEditRecordingProvider(), new TimeEdit(), c => c.Time = new DateTime(2026, 1, 1, 9, 30, 0)),
        ["DevExpress.TrackBarControl"] = host => Record(host, new DevExpressSupport.TrackBarControlRecordingProvider(), new TrackBarControl(), c => c.Value = 7),
        ["DevExpress.ScrollBar"] = host => Record(host, new DevExpressSupport.BaseScrollBarRecordingProvider(), new ScrollBarBase(), c => c.Value = 30),
        ["DevExpress.NavBar"] = host =>
        {
            var navBar = new DevExpress.XtraNavBar.NavBarControl();
            var mail = navBar.Add("Mail");
            var calendar = navBar.Add("Calendar");
            // Expands and collapses one group, activates another, then collapses and re-expands
            // the navigation pane.
            Record(host, new DevExpressSupport.XtraNavBarControlRecordingProvider(), navBar,
                c => calendar.Expanded = true, c => calendar.Expanded = false, c => c.ActiveGroup = mail,
                c => c.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Collapsed,
                c => c.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Expanded);
        },
        ["DevExpress.XtraTab"] = host =>
        {
            var tabs = new DevExpress.XtraTab.XtraTabControl();
            // The last two pages share a caption, so selecting TabPages[2] picks the second page
            // of the pair.
            foreach (string caption in new[] { "General", "Advanced", "Advanced" })
                tabs.TabPages.Add(new DevExpress.XtraTab.XtraTabPage { Text = caption });
            Record(host, new DevExpressSupport.XtraTabControlRecordingProvider(), tabs, c => c.SelectedTabPage = c.TabPages[0], c => c.SelectedTabPage = c.TabPages[2]);
        },
        ["DevExpress.XtraTreeList"] = host =>
        {
            var tree = new DevExpress.XtraTreeList.TreeList();
            // The root is appended with a parent id of -1, and one child goes under root.Id, so
            // the root has something to expand.
            var root = tree.AppendNode(null, -1);
            tree.AppendNode(null, root.Id);
            Record(host, new DevExpressSupport.XtraTreeListRecordingProvider(), tree, c => root.Expanded = true, c => root.Expanded = false);
        },
        ["Syncfusion.CheckBoxAdv"] = host => Record(host, new SyncfusionSupport.CheckBoxAdvRecordingProvider(), new CheckBoxAdv(),
            c => c.CheckState = CheckState.Checked, c => c.CheckState = CheckState.Indeterminate, c => c.CheckState = CheckState.Unchecked),
        ["Syncfusion.ComboBoxBase"] = host => Record(host, new SyncfusionSupport.ComboBoxBaseRecordingProvider(), new ComboBoxBase(), c => c.DroppedDown = true, c => c.DroppedDown = false),
        ["Syncfusion.ComboDropDown"] = host => Record(host, new SyncfusionSupport.ComboDropDownRecordingProvider(), new ComboDropDown(), c => c.DroppedDown = true, c => c.DroppedDown = false),
        ["Syncfusion.ScrollBarCustomDraw"] = host => Record(host, new SyncfusionSupport.ScrollBarCustomDrawRecordingProvider(), new Syncfusion.Windows.Forms.ScrollBarCustomDraw(), c => c.Value = 15),
        ["Syncfusion.TrackBarEx"] = host => Record(host, new SyncfusionSupport.TrackBarExRecordingProvider(), new TrackBarEx(), c => c.Value = 4),
        ["Syncfusion.TabControlAdv"] = host =>
        {
            var tabs = new TabControlAdv();
            foreach (string caption in new[] { "One", "Two", "Three" })
                tabs.TabPages.Add(new TabPageAdv { Text = caption });
            // Closes the middle page, "Two".
            Record(host, new SyncfusionSupport.TabControlAdvRecordingProvider(), tabs, c => ((TabPageAdv)c.TabPages[1]).Close());
        },
        ["Syncfusion.TreeViewAdv"] = host =>
        {
            // The tree has Root with a Child under it, and an Options node with a checkbox. The
            // click lands 4 pixels inside Root's bounds, and the double click 6 by 5 inside
            // Options.
            var tree = new TreeViewAdv { PathSeparator = "/" };
            var root = tree.Add("Root");
            var child = root.Add("Child");
            var options = tree.Add("Options");
            options.ShowCheckBox = true;
            Record(host, new SyncfusionSupport.TreeViewAdvRecordingProvider(), tree, c => child.Expanded = true, c => child.Expanded = false,
                c => Mouse(c, "OnClick", root.Bounds.Left + 4, root.Bounds.Top + 4),
                c => Mouse(c, "OnDoubleClick", options.Bounds.Left + 6, options.Bounds.Top + 5));
        },
        ["Syncfusion.XPToolBar"] = host =>
        {
            var toolBar = new Syncfusion.Windows.Forms.Tools.XPMenus.XPToolBar();
            var bold = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem { Text = "Bold" };
            var more = new Syncfusion.Windows.Forms.Tools.XPMenus.DropDownBarItem { Text = "More" };
            toolBar.Bar.Items.AddRange(new object[] { bold, more });
            // Checks and unchecks both a plain bar item and a drop-down item.
            Record(host, new SyncfusionSupport.XPToolBarBarItemRecordingProvider(), toolBar, c => bold.Checked = true, c => more.Checked = true, c => bold.Checked = false);
        },
        ["Telerik.RadCalendar"] = host => Record(host, new TelerikSupport.RadCalendarRecordingProvider(), new RadCalendar(), c => c.FocusedDate = new DateTime(2026, 7, 4)),
        ["Telerik.RadCheckBox"] = host => Record(host, new TelerikSupport.RadCheckBoxRecordingProvider(), new RadCheckBox(),
            c => c.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On, c => c.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Indeterminate),
        ["Telerik.RadComboBox"] = host => Record(host, new TelerikSupport.RadComboBoxRecordingProvider(), new RadComboBox(), c => c.ShowDropDown(), c => c.CloseDropDown()),
        ["Telerik.RadDateTimePicker"] = host => Record(host, new TelerikSupport.RadDateTimePickerRecordingProvider(), new RadDateTimePicker(), c => c.Value = new DateTime(2027, 2, 1)),
        ["Telerik.RadMaskedEditBox"] = host => Record(host, new TelerikSupport.RadMaskedEditBoxRecordingProvider(), new RadMaskedEditBox(), c => c.Text = "555-0100"),
        ["Telerik.RadMultiColumnComboBox"] = host => Record(host, new TelerikSupport.RadMultiColumnComboBoxRecordingProvider(), new RadMultiColumnComboBox(), c => c.ShowDropDown(), c => c.CloseDropDown()),
        ["Telerik.RadScrollBar"] = host => Record(host, new TelerikSupport.RadScrollBarRecordingProvider(), new RadScrollBar(), c => c.Value = 64),
        ["Telerik.RadSpinEditor"] = host => Record(host, new TelerikSupport.RadSpinEditorRecordingProvider(), new RadSpinEditor(), c => c.Value = 3.25m),
        ["Telerik.RadTextBox"] = host => Record(host, new TelerikSupport.RadTextBoxRecordingProvider(), new RadTextBox(), c => c.Text = "hello"),
        ["Telerik.RadToggleButton"] = host => Record(host, new TelerikSupport.RadToggleButtonRecordingProvider(), new RadToggleButton(),
            c => c.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On, c => c.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off),
        ["Telerik.RadTrackBar"] = host => Record(host, new TelerikSupport.RadTrackBarRecordingProvider(), new RadTrackBar(), c => c.Value = 9),
        ["Infragistics.UltraButton"] = host => Record(host, new InfragisticsSupport.UltraButtonRecordingProvider(), new Infragistics.Win.Misc.UltraButton(), c => c.PerformClick()),
        ["Infragistics.UltraDropDownButton"] = host => Record(host, new InfragisticsSupport.UltraDropDownButtonRecordingProvider(), new Infragistics.Win.Misc.UltraDropDownButton(),
            c => c.PerformClick(), c => c.DropDown(), c => c.CloseUp()),
        ["Infragistics.EditorButtons"] = host =>
        {
            var editor = new UltraTextEditor();
            var state = editor.AddButton(new StateEditorButton());
            var list = editor.AddButton(new DropDownEditorButton());
            var button = editor.AddButton(new EditorButton());
            var spin = editor.AddButton(new SpinEditorButton());
            // Each of the four editor buttons is a different kind and gets its own change: check,
            // drop down and close up, click, and two spins.
            Record(host, new InfragisticsSupport.UltraEditorButtonsRecordingProvider(), editor, c => state.CheckState = CheckState.Checked,
                c => list.DropDown(), c => list.CloseUp(), c => button.PerformClick(), c => spin.Spin(Infragistics.Win.SpinButtonItem.NextItem), c => spin.Spin(Infragistics.Win.SpinButtonItem.First));
        },
        ["Infragistics.UltraExplorerBar"] = host =>
        {
            var bar = new Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar();
            var tasks = bar.Add("Tasks");
            Record(host, new InfragisticsSupport.UltraExplorerBarRecordingProvider(), bar, c => tasks.Expanded = true, c => tasks.Expanded = false, c => c.SelectedGroup = tasks);
        },
        ["Infragistics.UltraGrid"] = host =>
        {
            var grid = new Infragistics.Win.UltraWinGrid.UltraGrid();
            // The first row exists only so that the row expanded and collapsed is the second one.
            grid.AddRow();
            var row = grid.AddRow();
            Record(host, new InfragisticsSupport.UltraGridRecordingProvider(), grid, c => row.Expanded = true, c => row.Expanded = false);
        },
        ["Infragistics.UltraTabControl"] = host =>
        {
            var tabs = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
            var general = tabs.Add("General");
            var second = tabs.Add("Extra");
            var third = tabs.Add("Extra");
            // Two tabs share the caption "Extra". The scenario activates the first tab, then the
            // third, then closes the second.
            Record(host, new InfragisticsSupport.UltraTabControlRecordingProvider(), tabs, c => c.ActiveTab = general, c => c.ActiveTab = third, c => second.Close());
        },
        ["Infragistics.UltraTree"] = host =>
        {
            var tree = new Infragistics.Win.UltraWinTree.UltraTree();
            // The folder gets a child so it has something to expand.
            var folder = tree.Add("Root").Add("Folder");
            folder.Add("File");
            Record(host, new InfragisticsSupport.UltraTreeRecordingProvider(), tree, c => folder.Expanded = true, c => folder.Expanded = false);
        },
    };

    public static void Main(string[] args)
    {
        // One Host serves every scenario. An unknown name given on the command line throws
        // KeyNotFoundException at the dictionary lookup.
        var host = new Host();
        foreach (string name in args.Length > 0 ? args : All.Keys.ToArray())
        {
            Console.WriteLine("== " + name);
            All[name](host);
        }
    }
}

/// <summary>A provider author's calls into the SDK that no shipped provider makes.</summary>
public class SampleRecordingProvider : BaseRecordingProvider
{
    public void RecordAll()
    {
        // Records a method call and a property set, then sets a standard filter for each of
        // clicks, double clicks, drags, keys and mouse wheel, each with its own argument.
        RecordMethodCall("Open", "file.txt", 3);
        RecordPropertySet("Caption", "Hello", 2);
        FilterStdClicks(MouseButton.mbLeft, 1);
        FilterStdDblClicks(MouseButton.mbRight, 2);
        FilterStdDrags(MouseButton.mbMiddle, 3);
        FilterStdKeys(4);
        FilterStdMouseWheel(5);
        // Prints what GetParameter returns for "Mode".
        Console.WriteLine("GetParameter(Mode) = " + GetParameter("Mode"));
    }
}

public class SampleActionsProvider : BaseActionsProvider
{
    public void Act()
    {
        // Logs one message and one error at different priorities, then runs a click, a drag, keys
        // and a mouse wheel through StdActions.
        Log.Message("Clicked", "the sample action", LogMessagePriority.pmHigher);
        Log.Error("Failed", "", LogMessagePriority.pmLowest);
        StdActions.Click(10, 20, MouseButton.mbLeft, ShiftKey.skShift | ShiftKey.skCtrl);
        StdActions.Drag(1, 2, 30, 40, MouseButton.mbRight, ShiftKey.skNoShift);
        StdActions.Keys("abc[Enter]");
        StdActions.MouseWheel(-3, ShiftKey.skAlt);
    }
}
