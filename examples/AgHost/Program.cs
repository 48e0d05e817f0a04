// Does the test tool's browser side for the Silverlight agent (011) and its control providers
// (010): starts a small application on the Silverlight stand-in (whose root holds the agent's
// loader, as the application's XAML does), then calls the agent through its registered script
// object, answers the agent's callbacks, and prints what it receives.
//   mono AgHostExample.exe
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using FensaRex.TestComplete.AgAgent.Core;
using Silverlight.StandIn;

/// <summary>A type of the application, for the reflection calls.</summary>
public class SampleData
{
    /// <summary>
    /// Reflection() sets field 0 of this type to 7 through the agent, then prints that field's name
    /// and value.
    /// </summary>
    public int Count;
    /// <summary>
    /// Reflection() calls constructor 0 through the agent with a single boxed Int32 of 3.
    /// </summary>
    public SampleData(int count) { Count = count; }
    /// <summary>
    /// Reflection() writes "seven" through the setter of property 0 and reads it back through the
    /// getter.
    /// </summary>
    public string Label { get; set; } = "none";
    /// <summary>
    /// Reflection() calls this with "21" and reads the out value from the argument array after the
    /// call: TryParse gives 21, the doubling gives 42, and the result is true.
    /// </summary>
    public bool TryDouble(string text, out int value)
    {
        bool ok = int.TryParse(text, out value);
        // The doubling runs whether or not parsing succeeded. On failure TryParse leaves value at
        // 0, so the out value is still 0 and the result is false.
        value *= 2;
        return ok;
    }
}

/// <summary>The application: a canvas of controls, the agent's loader, and a popup.</summary>
public class SampleApp : Application
{
    /// <summary>
    /// Lets host code reach a control by name and change it directly. A later Add with the same
    /// name replaces the entry, so "dup" ends up as the "Stop" control, not the "Go" one.
    /// </summary>
    internal readonly Dictionary<string, FrameworkElement> Elements = new Dictionary<string, FrameworkElement>();

    /// <summary>
    /// Names, sizes and places the element on the canvas, appends it to the panel, and registers it
    /// in Elements. It returns the element with its own type so callers can keep a typed reference.
    /// </summary>
    T Add<T>(Panel panel, T element, string name, double left, double top, double width, double height) where T : FrameworkElement
    {
        element.Name = name;
        element.Width = width;
        element.Height = height;
        Canvas.SetLeft(element, left);
        Canvas.SetTop(element, top);
        panel.Children.Add(element);
        // Indexer assignment, not Add, so a repeated name overwrites the entry instead of
        // throwing.
        Elements[name] = element;
        return element;
    }

    public SampleApp()
    {
        var root = new Canvas { Name = "root", Width = 400, Height = 300 };
        // The loader goes in first, with zero size at the origin. That puts it in the tree before
        // any visible control and keeps it from covering any of them.
        Add(root, new FensaRex.TestComplete.AgAgent.Core.AgAgentLoader(), "agentLoader", 0, 0, 0, 0);
        Add(root, new TextBlock { Text = "Orders" }, "title", 10, 0, 100, 10);
        Add(root, new TextBox(), "nameBox", 10, 10, 200, 24);
        Add(root, new PasswordBox(), "passwordBox", 10, 40, 200, 24);
        Add(root, new AutoCompleteBox(), "cityBox", 10, 70, 200, 24);
        Add(root, new Calendar(), "calendar", 220, 10, 170, 150);
        Add(root, new DatePicker(), "datePicker", 10, 100, 200, 24);
        Add(root, new ScrollBar { Orientation = Orientation.Horizontal }, "scrollBar", 10, 130, 200, 16);
        Add(root, new Slider(), "slider", 10, 150, 200, 20);
        // Two controls on the canvas are named "dup". Both stay in the visual tree, but only the
        // second is kept in Elements.
        Add(root, new ContentControl { Content = "Go" }, "dup", 10, 180, 60, 24);
        Add(root, new ContentControl { Content = "Go" }, "other", 80, 180, 60, 24);
        Add(root, new ContentControl { Content = "Stop" }, "dup", 150, 180, 60, 24);
        // Disabled from the start, so Tree() prints the enabled state of a control that can't be
        // used.
        var disabled = Add(root, new ContentControl { Content = "Off", IsEnabled = false }, "disabled", 220, 180, 60, 24);
        var popupPanel = new Canvas { Width = 100, Height = 50 };
        Add(popupPanel, new ContentControl { Content = "Menu item" }, "menuItem", 5, 5, 80, 20);
        // The popup isn't a child of the root canvas, so it is registered in Elements by hand.
        // Tree() finds it by name through the agent's children.
        var popup = new Popup { Name = "menu", Child = popupPanel, HorizontalOffset = 300, VerticalOffset = 200 };
        Elements["menu"] = popup;
        // Opened before RootVisual is set, so the popup and its menuItem already exist when the
        // agent first walks the tree.
        popup.IsOpen = true;
        RootVisual = root;
        // At a factor of 2, the popup's menuItem (offset 300 + 5, 200 + 5, size 80 by 20) would
        // span 610 to 770 by 410 to 450. That range contains the point (620, 420) that Tree()
        // looks up.
        Host.Content.ZoomFactor = 2.0;
        ((Control)Elements["nameBox"]).Focus();
    }
}

public static class AgHostExample
{
    /// <summary>
    /// Locked in Print because the default callback case shows that callbacks may arrive on the
    /// page thread as well as the UI thread.
    /// </summary>
    public static readonly List<string> Lines = new List<string>();
    /// <summary>
    /// Set in Start and used by every later step, so Start must run before any of them.
    /// </summary>
    public static object Agent;
    public static SampleApp App;
    /// <summary>
    /// Holds recording events built through the Page callbacks, keyed "event1", "event2" and so on.
    /// Nothing is ever removed, so count + 1 always yields a new key.
    /// </summary>
    static readonly Dictionary<string, Dictionary<string, object>> events = new Dictionary<string, Dictionary<string, object>>();

    public static void Print(string line)
    {
        lock (Lines) Lines.Add(line);
        Console.WriteLine(line);
    }

    /// <summary>A call from page script through the bridge.</summary>
    public static object Call(object target, string method, params object[] args) => Plugin.CallScriptable(target, method, args);

    /// <summary>The page's callback object, handed to a notifying agent.</summary>
    public static readonly ScriptObject Page = new ScriptObject((name, args) =>
    {
        // The name is the callback method the agent invoked on the page object, and args are its
        // arguments in order.
        switch (name)
        {
            case "CreateRecordingEvent":
                // For example, with two events already stored, the new id is "event3". Its "type"
                // entry is the first argument.
                string id = "event" + (events.Count + 1);
                events[id] = new Dictionary<string, object> { ["type"] = args[0] };
                return id;
            case "SetRecordingEventData":
                // args[0] is an id from CreateRecordingEvent, args[1] a data key and args[2] its
                // value. An unknown id throws KeyNotFoundException.
                events[(string)args[0]][(string)args[1]] = args[2];
                return null;
            case "ProcessRecordingEvent":
                // Prints every stored pair, "type" included, followed by the two further
                // arguments. Returning true reports the event as handled.
                Print("Recorded " + string.Join(", ", events[(string)args[0]].Select(d => d.Key + "=" + d.Value)) + " on " + args[1] + "/" + args[2]);
                return true;
            default:
                // Every other callback is only printed. Dispatcher.CheckAccess tells whether it
                // ran on the UI thread.
                Print("Callback " + name + "(" + string.Join(", ", args) + ") on the " + (Deployment.Current.Dispatcher.CheckAccess() ? "UI" : "page") + " thread");
                return null;
        }
    });

    public static void Start()
    {
        string folder = Path.GetDirectoryName(typeof(AgHostExample).Assembly.Location);
        // The factory builds SampleApp and keeps it in App. The script object is looked up only
        // after this call, since the agent's loader is created with SampleApp.
        Plugin.Start(folder, new[] { "FensaRex.TestComplete.AgAgent.dll", "MicrosoftAgControlsSupport.dll", "AgHostExample.exe" }, () => App = new SampleApp());
        Agent = HtmlPage.GetScriptableObject("tcAgAgent8");
    }

    public static void Handshake()
    {
        // Protocol version, minimal runtime version and status are fetched through three separate
        // bridge calls.
        Print("Protocol " + Call(Agent, "GetProtocolVersion") + ", runtime " + Call(Agent, "GetMinimalRuntimeVersion") + ", status " + Call(Agent, "GetStatus"));
        Call(Agent, "SetOptionBool", "IncludeAllControls", true);
        Call(Agent, "SetOptionInt32", "Unknown", 1);
        object notifying = Call(Agent, "CreateNotifyingAgent");
        // Hands over the Page object, so this agent's callbacks reach the switch in Page.
        Call(notifying, "Initialize", Page, 0);
        // A second notifying agent is created only to print its key next to the first agent's key.
        Print("Notifying agent " + Call(notifying, "GetKey") + ", second " + Call(Call(Agent, "CreateNotifyingAgent"), "GetKey"));
        // Only the first agent is disposed, by its key.
        Call(Agent, "DisposeNotifyingAgent", Call(notifying, "GetKey"));
    }

    /// <summary>
    /// Builds the method name from the type, so "Int32" calls "UnboxInt32" with the wrapper.
    /// </summary>
    static object Unbox(string type, object wrapper) => Call(Agent, "Unbox" + type, wrapper);

    public static void Boxing()
    {
        // Each value is boxed by the agent and unboxed right away, so each pair shows the round
        // trip for one primitive type.
        Print("Boolean " + Unbox("Boolean", Call(Agent, "BoxBoolean", true)) + ", SByte " + Unbox("SByte", Call(Agent, "BoxSByte", (sbyte)-5)) + ", Byte " + Unbox("Byte", Call(Agent, "BoxByte", (byte)250))
            + ", Char " + Unbox("Char", Call(Agent, "BoxChar", 65u)) + ", Int16 " + Unbox("Int16", Call(Agent, "BoxInt16", (short)-300)) + ", UInt16 " + Unbox("UInt16", Call(Agent, "BoxUInt16", (ushort)65000))
            + ", Int32 " + Unbox("Int32", Call(Agent, "BoxInt32", -70000)) + ", UInt32 " + Unbox("UInt32", Call(Agent, "BoxUInt32", -1))
            + ", Single " + Unbox("Single", Call(Agent, "BoxSingle", 1.5f)) + ", Double " + Unbox("Double", Call(Agent, "BoxDouble", 2.25)) + ", String " + Unbox("String", Call(Agent, "BoxString", "text")));
        // Each 64-bit value is boxed from two Int32 arguments and read back through separate Hi
        // and Lo unbox calls.
        object int64 = Call(Agent, "BoxInt64", 5, -2);
        object uint64 = Call(Agent, "BoxUInt64", -1, 1);
        object intPtr = Call(Agent, "BoxIntPtr", 16, 0);
        Print("Int64 " + ((ObjectWrapper)int64).GetObjectType().GetName() + " hi " + Unbox("Int64Hi", int64) + " lo " + Unbox("Int64Lo", int64)
            + ", UInt64 hi " + Unbox("UInt64Hi", uint64) + " lo " + Unbox("UInt64Lo", uint64) + ", IntPtr lo " + Unbox("IntPtrLo", intPtr));
        // The arguments match the parameter order of System.Decimal's (lo, mid, hi, isNegative,
        // scale) constructor, which for these values gives -123.45.
        object money = Call(Agent, "BoxDecimal", 12345, 0, 0, true, (byte)2);
        Print("Decimal lo " + Unbox("DecimalLo", money) + " scale " + Unbox("DecimalScale", money) + " negative " + Unbox("DecimalIsNegative", money));
        // The agent returns the date as an OLE Automation double. FromOADate turns it back into a
        // DateTime, printed in the sortable "s" format. The enum is boxed from the agent's
        // DayOfWeek type wrapper and the name "friday".
        Print("DateTime " + DateTime.FromOADate((double)Unbox("DateTime", Call(Agent, "BoxDateTime", 2026, 12, 14, 9, 30, 0))).ToString("s")
            + ", enum " + Unbox("Enum", Call(Agent, "BoxEnum", TypeOf(typeof(DayOfWeek)), "friday"))
            + ", DBNull " + ((ObjectWrapper)Call(Agent, "BoxDBNull")).GetObjectType().GetName());
    }

    /// <summary>The agent's wrapper of a type, found through the assemblies the agent lists.</summary>
    static object TypeOf(Type type)
    {
        // First matches the assembly by full name, then the type by full name within it. Returns
        // null if either is missing, and callers cast the result without a check.
        var assemblies = (ArrayWrapper)Call(Agent, "GetAssemblies");
        for (int i = 0; i < assemblies.GetCount(); i++)
        {
            var assembly = (FensaRex.TestComplete.AgAgent.Core.Reflection.AssemblyWrapper)assemblies.GetItem(i);
            if (assembly.GetFullName() != type.Assembly.FullName) continue;
            var types = assembly.GetTypes();
            for (int t = 0; t < types.GetCount(); t++)
                if (((FensaRex.TestComplete.AgAgent.Core.Reflection.TypeWrapper)types.GetItem(t)).GetFullName() == type.FullName) return types.GetItem(t);
        }
        return null;
    }

    public static void Reflection()
    {
        var assemblies = (ArrayWrapper)Call(Agent, "GetAssemblies");
        // Split(',')[0] keeps the simple name, so "Name, Version=…" prints as "Name".
        Print("Assemblies: " + string.Join(", ", Enumerable.Range(0, assemblies.GetCount()).Select(i => ((FensaRex.TestComplete.AgAgent.Core.Reflection.AssemblyWrapper)assemblies.GetItem(i)).GetFullName().Split(',')[0])));
        var type = (FensaRex.TestComplete.AgAgent.Core.Reflection.TypeWrapper)TypeOf(typeof(SampleData));
        // CollectInfo is called before the counts and member getters are read, as Property() also
        // does.
        type.CollectInfo();
        Print("Type " + type.GetFullName() + " (" + type.GetSignature() + "): fields " + type.GetFieldsCount() + ", properties " + type.GetPropertiesCount() + ", methods "
            + string.Join(" ", Enumerable.Range(0, type.GetMethodsCount()).Select(i => type.GetMethod(i).GetName())) + ", constructors " + type.GetConstructorsCount());
        // The argument array is Object-typed, with one slot for constructor 0's single parameter.
        var args = (ArrayWrapper)Call(Agent, "NewArray", Call(Agent, "GetObjectType"), 1);
        args.SetItem(0, (ObjectWrapper)Call(Agent, "BoxInt32", 3));
        ObjectWrapper sample = type.GetConstructor(0).Invoke(args);
        // Finds the method by name. First throws if the type has no TryDouble.
        var tryDouble = Enumerable.Range(0, type.GetMethodsCount()).Select(type.GetMethod).First(m => m.GetName() == "TryDouble");
        // Only slot 0 is filled. Slot 1 stands for the out parameter and is read back after the
        // call.
        var tryArgs = (ArrayWrapper)Call(Agent, "NewArray", Call(Agent, "GetObjectType"), 2);
        tryArgs.SetItem(0, (ObjectWrapper)Call(Agent, "BoxString", "21"));
        ObjectWrapper ok = tryDouble.Invoke(sample, tryArgs);
        Print("TryDouble(\"21\") " + Unbox("Boolean", ok) + ", out " + Unbox("Int32", tryArgs.GetItem(1)));
        var count = type.GetField(0);
        count.SetValue(sample, (ObjectWrapper)Call(Agent, "BoxInt32", 7));
        var label = type.GetProperty(0);
        var labelArgs = (ArrayWrapper)Call(Agent, "NewArray", Call(Agent, "GetObjectType"), 1);
        labelArgs.SetItem(0, (ObjectWrapper)Call(Agent, "BoxString", "seven"));
        label.GetSetMethod().Invoke(sample, labelArgs);
        Print("Field " + count.GetName() + " = " + Unbox("Int32", count.GetValue(sample)) + ", property " + label.GetName() + " = "
            + Unbox("String", label.GetGetMethod().Invoke(sample, (ArrayWrapper)Call(Agent, "NewArray", Call(Agent, "GetObjectType"), 0))) + ", access " + label.GetReadWriteAccess());
        // Only index 2 is set, so items 0 and 1 print the array's default values.
        var numbers = (ArrayWrapper)Call(Agent, "NewArray", Call(Agent, "GetInt32Type"), 3);
        numbers.SetItem(2, (ObjectWrapper)Call(Agent, "BoxInt32", 9));
        Print("Array of " + numbers.GetCount() + ": " + string.Join(", ", Enumerable.Range(0, 3).Select(i => Unbox("Int32", numbers.GetItem(i)))) + ", type " + numbers.GetObjectType().GetSignature());
        // Prints the cookie of the same object twice and of another object once, so they can be
        // compared.
        Print("Cookies: " + sample.GetCookie() + " " + sample.GetCookie() + " " + ((ObjectWrapper)Call(Agent, "BoxString", "other")).GetCookie());
    }

    /// <summary>
    /// A null parent lists the top-level elements. MoveNextQuick returns null at the end, which
    /// stops the loop.
    /// </summary>
    public static List<FensaRex.TestComplete.AgAgent.UI.UIElementWrapper> Children(object parent)
    {
        var children = new List<FensaRex.TestComplete.AgAgent.UI.UIElementWrapper>();
        var enumerator = (EnumeratorWrapper)Call(Agent, "NUIObject_GetChildren", parent);
        for (ObjectWrapper child; (child = enumerator.MoveNextQuick()) != null;)
            children.Add((FensaRex.TestComplete.AgAgent.UI.UIElementWrapper)child);
        return children;
    }

    public static FensaRex.TestComplete.AgAgent.UI.UIElementWrapper Find(string name)
    {
        var top = Children(null);
        // Searches only the top level and the level below it, in that order, and returns the first
        // match. So "dup" gives the first one the agent lists, and a missing name throws
        // InvalidOperationException.
        return top.Concat(top.SelectMany(Children)).First(c => c.GetName() == name);
    }

    public static void Tree()
    {
        // Both "dup" controls appear here. GetIndex is printed next to each name to tell them
        // apart.
        Print("Top: " + string.Join(", ", Children(null).Select(c => c.GetName() + "#" + c.GetIndex())));
        Print("In the popup: " + string.Join(", ", Children(Find("menu")).Select(c => c.GetName() + " under " + ((FensaRex.TestComplete.AgAgent.UI.UIElementWrapper)c.GetParent()).GetName())));
        foreach (string name in new[] { "nameBox", "dup", "other", "menuItem", "disabled" })
        {
            var e = Find(name);
            Print(name + ": text '" + e.GetText() + "', pattern " + e.GetNamingPattern(true, false) + "/" + e.GetNamingPattern(false, false) + ", rect " + e.GetLeftInApp() + "," + e.GetTopInApp() + "," + e.GetWidth() + "," + e.GetHeight()
                + ", visible " + e.GetVisible() + ", enabled " + e.GetEnabled() + ", focused " + e.GetFocused());
        }
        var box = Find("nameBox");
        // Hit tests the same element at two points, then asks the agent which element lies at each
        // of two points.
        Print("Hit test nameBox at (40, 30): " + box.HitTestInApp(40, 30) + ", at (40, 90): " + box.HitTestInApp(40, 90));
        Print("From point (40, 90): " + ((FensaRex.TestComplete.AgAgent.UI.UIElementWrapper)Call(Agent, "GetNUIObjectFromPoint", 40, 90)).GetName()
            + ", (620, 420): " + ((FensaRex.TestComplete.AgAgent.UI.UIElementWrapper)Call(Agent, "GetNUIObjectFromPoint", 620, 420)).GetName()
            + ", focused " + ((FensaRex.TestComplete.AgAgent.UI.UIElementWrapper)Call(Agent, "GetFocusedNUIObject")).GetName());
        // Moves focus from nameBox, which SampleApp focused, so the second query shows the change.
        Find("passwordBox").SetFocused();
        Print("After SetFocused: " + ((FensaRex.TestComplete.AgAgent.UI.UIElementWrapper)Call(Agent, "GetFocusedNUIObject")).GetName());
    }

    /// <summary>
    /// Calls a parameterless getter on the target's runtime type and unboxes the result by its type
    /// name. This works only where the name matches an Unbox suffix, such as "Double" for a slider
    /// value giving UnboxDouble.
    /// </summary>
    static object Property(ObjectWrapper target, string getter)
    {
        var type = target.GetObjectType();
        type.CollectInfo();
        var method = Enumerable.Range(0, type.GetMethodsCount()).Select(type.GetMethod).First(m => m.GetName() == getter);
        ObjectWrapper result = method.Invoke(target, (ArrayWrapper)Call(Agent, "NewArray", Call(Agent, "GetObjectType"), 0));
        return Unbox(result.GetObjectType().GetName(), result);
    }

    public static void Patterns()
    {
        // Values are set on the UI thread through Plugin.Invoke before the patterns are read, so
        // the output shows "Ann" and 40.
        Plugin.Invoke(() => ((TextBox)App.Elements["nameBox"]).Text = "Ann");
        Plugin.Invoke(() => ((Slider)App.Elements["slider"]).Value = 40);
        ObjectWrapper textPeer = Find("nameBox").GetOrCreateAutomationPeer();
        var value = (ObjectWrapper)Call(Agent, "AutomationPeer_GetPattern", textPeer, "value");
        var range = (ObjectWrapper)Call(Agent, "AutomationPeer_GetPattern", Find("slider").GetOrCreateAutomationPeer(), "RangeValue");
        // A null result from a pattern lookup prints as "none".
        Print("Value pattern: " + value.GetObjectType().GetName() + " '" + Property(value, "get_IValueProvider_Value") + "', range value " + Property(range, "get_IRangeValueProvider_Value")
            + " of " + Property(range, "get_IRangeValueProvider_Maximum") + ", toggle pattern " + (Call(Agent, "AutomationPeer_GetPattern", textPeer, "Toggle") ?? "none"));
    }

    /// <summary>Attaches a 010 provider to the control, changes the control on the UI thread, and disposes the provider.</summary>
    static void Record(object notifying, string provider, string control, Action<FrameworkElement> change)
    {
        // The provider type is looked up by the full name of MicrosoftAgControlsSupport's assembly
        // and the class name with its namespace prefixed.
        object type = Call(notifying, "FindRecordingProviderType", typeof(MicrosoftAgControlsSupport.tcMicrosoftAgTextBoxControlSupport).Assembly.FullName, "MicrosoftAgControlsSupport." + provider);
        // The provider is bound to the element wrapper, with the control's name and a key of
        // "key-" plus that name, such as "key-slider".
        object recording = Call(notifying, "CreateRecordingProvider", type, Find(control), control, "key-" + control);
        // The change runs twice: once with the provider attached and once after it is disposed, so
        // the two outputs can be compared.
        Plugin.Invoke(() => change(App.Elements[control]));
        Call(notifying, "DisposeRecordingProvider", recording);
        Plugin.Invoke(() => change(App.Elements[control]));
    }

    public static void Recording()
    {
        // A fresh notifying agent bound to Page, so recorded events go through
        // CreateRecordingEvent, SetRecordingEventData and ProcessRecordingEvent.
        object notifying = Call(Agent, "CreateNotifyingAgent");
        Call(notifying, "Initialize", Page, 0);
        Call(notifying, "StartRecording");
        Record(notifying, "tcMicrosoftAgTextBoxControlSupport", "nameBox", e => ((TextBox)e).Text += "!");
        Record(notifying, "tcMicrosoftAgPasswordBoxControlSupport", "passwordBox", e => ((PasswordBox)e).Password += "s3cret");
        Record(notifying, "tcMicrosoftAgAutoCompleteBoxControlSupport", "cityBox", e => ((AutoCompleteBox)e).Text += "Paris");
        // With no date selected, a fixed fallback date is used. Each call then moves the selection
        // one day on.
        Record(notifying, "tcMicrosoftAgCalendarControlSupport", "calendar", e => ((Calendar)e).SelectedDate = (((Calendar)e).SelectedDate ?? new DateTime(2026, 12, 23)).AddDays(1));
        Record(notifying, "tcMicrosoftAgDatePickerControlSupport", "datePicker", e => ((DatePicker)e).SelectedDate = (((DatePicker)e).SelectedDate ?? new DateTime(2027, 1, 1)).AddDays(1));
        // Scrolls 25 past the current value, with ThumbPosition as the scroll event type.
        Record(notifying, "tcMicrosoftAgScrollBarControlSupport", "scrollBar", e => ((ScrollBar)e).ScrollTo(((ScrollBar)e).Value + 25, ScrollEventType.ThumbPosition));
        Record(notifying, "tcMicrosoftAgSliderControlSupport", "slider", e => ((Slider)e).Value += 5);
        // SyncInvoke, IsSyncObject and NeedSyncInvoke are printed side by side for the same
        // element.
        Print("SyncInvoke on nameBox: " + Call(notifying, "SyncInvoke", Find("nameBox"), 1, 0, 2, 0, 1000) + ", is sync object " + Call(notifying, "IsSyncObject", Find("nameBox"))
            + ", needs sync " + Call(notifying, "NeedSyncInvoke", Find("nameBox")));
        Call(notifying, "StopRecording");
        // Changed after StopRecording with no provider attached.
        Plugin.Invoke(() => ((TextBox)App.Elements["nameBox"]).Text = "not recorded");
    }

    public static void Main()
    {
        // The steps run in order: Start sets Agent and App, which every later step uses, and
        // Plugin.Exit comes last.
        Start();
        Handshake();
        Boxing();
        Reflection();
        Tree();
        Patterns();
        Recording();
        Plugin.Exit();
    }
}
