// Stand-in for the Silverlight runtime (a host that can't be had here): one assembly that the
// agent (011) and its control providers (010) compile and run against instead of WPF, holding only
// the members they call. It really keeps a visual tree with positions, a dispatcher thread, the
// focus, the open popups and the registered scriptable objects; Silverlight.StandIn.Plugin does the
// plug-in's part (starts the application on its UI thread, passes page-script calls, ends it).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Threading;

namespace Silverlight.StandIn
{
    /// <summary>The plug-in that hosts one application: its UI thread, its package and its page.</summary>
    public static class Plugin
    {
        public static string PackageFolder { get; private set; }

        /// <summary>Starts the application's UI thread with the package's parts, and creates the application on it.</summary>
        public static void Start(string packageFolder, IEnumerable<string> parts, Func<System.Windows.Application> createApplication)
        {
            PackageFolder = packageFolder;
            var dispatcher = Dispatcher.StartThread("Silverlight UI");
            var deployment = new System.Windows.Deployment(dispatcher);
            deployment.Parts.AddRange(parts.Select(p => new System.Windows.AssemblyPart { Source = p }));
            System.Windows.Deployment.Current = deployment;
            Invoke(() => System.Windows.Application.Current = createApplication());
        }

        /// <summary>Runs code on the UI thread and waits for it, as user input and layout do.</summary>
        public static void Invoke(Action action) => System.Windows.Deployment.Current.Dispatcher.Invoke(action);

        /// <summary>Calls a method of a registered scriptable object, as page script does through the bridge.</summary>
        public static object CallScriptable(object target, string method, params object[] args)
        {
            if (!target.GetType().IsDefined(typeof(System.Windows.Browser.ScriptableTypeAttribute), true))
                throw new InvalidOperationException(target.GetType().Name + " is not scriptable.");
            MethodInfo info = target.GetType().GetMethods().FirstOrDefault(m => m.Name == method && m.GetParameters().Length == args.Length)
                ?? throw new MissingMethodException(target.GetType().Name, method);
            return info.Invoke(target, args);
        }

        /// <summary>Ends the application: Exit is raised on the UI thread, then the thread stops.</summary>
        public static void Exit()
        {
            Invoke(() => System.Windows.Application.Current.OnExit());
            System.Windows.Deployment.Current.Dispatcher.Stop();
        }
    }
}

namespace System.Windows.Threading
{
    public class DispatcherOperation
    {
        internal readonly ManualResetEvent Done = new ManualResetEvent(false);
        internal Exception Error;
    }

    /// <summary>Runs queued calls one after another on its own thread.</summary>
    public class Dispatcher
    {
        [ThreadStatic] static Dispatcher current;
        readonly Queue<KeyValuePair<Action, DispatcherOperation>> queue = new Queue<KeyValuePair<Action, DispatcherOperation>>();
        Thread thread;
        bool stopped;

        internal static Dispatcher Current => current;

        internal static Dispatcher StartThread(string name)
        {
            var dispatcher = new Dispatcher();
            dispatcher.thread = new Thread(dispatcher.Run) { Name = name, IsBackground = true };
            dispatcher.thread.Start();
            return dispatcher;
        }

        void Run()
        {
            current = this;
            while (true)
            {
                KeyValuePair<Action, DispatcherOperation> next;
                lock (queue)
                {
                    while (queue.Count == 0 && !stopped) Monitor.Wait(queue);
                    if (queue.Count == 0) return;
                    next = queue.Dequeue();
                }
                // An exception from a queued call is only stored on its operation, where Invoke
                // rethrows it, so a BeginInvoke failure goes unreported; Silverlight reports
                // unhandled dispatcher exceptions through Application.UnhandledException.
                try { next.Key(); }
                catch (Exception e) { next.Value.Error = e is TargetInvocationException ? e.InnerException : e; }
                next.Value.Done.Set();
            }
        }

        public bool CheckAccess() => Thread.CurrentThread == thread;

        DispatcherOperation Enqueue(Action action)
        {
            var operation = new DispatcherOperation();
            lock (queue)
            {
                queue.Enqueue(new KeyValuePair<Action, DispatcherOperation>(action, operation));
                Monitor.Pulse(queue);
            }
            return operation;
        }

        public DispatcherOperation BeginInvoke(Delegate d, params object[] args) => Enqueue(() => d.DynamicInvoke(args));
        public DispatcherOperation BeginInvoke(Action a) => Enqueue(a);

        internal void Invoke(Action action)
        {
            if (CheckAccess()) { action(); return; }
            DispatcherOperation operation = Enqueue(action);
            operation.Done.WaitOne();
            if (operation.Error != null) throw operation.Error;
        }

        internal void Stop()
        {
            lock (queue) { stopped = true; Monitor.Pulse(queue); }
            thread.Join();
        }
    }
}

namespace System.Windows.Resources
{
    public class StreamResourceInfo
    {
        public StreamResourceInfo(Stream stream, string contentType) { Stream = stream; }
        public Stream Stream { get; }
    }
}

namespace System.Windows.Browser
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface | AttributeTargets.Struct)]
    public sealed class ScriptableTypeAttribute : Attribute { }

    /// <summary>An object of page script; the page answers its calls.</summary>
    public class ScriptObject
    {
        readonly Func<string, object[], object> page;
        public ScriptObject(Func<string, object[], object> page) { this.page = page; }
        public object Invoke(string name, params object[] args) => page(name, args);
    }

    public static class HtmlPage
    {
        static readonly Dictionary<string, object> scriptable = new Dictionary<string, object>();

        public static void RegisterScriptableObject(string scriptKey, object instance)
        {
            // This stub stores any instance, null included, and a key registered twice keeps the
            // later instance; Silverlight throws ArgumentNullException for a null instance.
            lock (scriptable) scriptable[scriptKey] = instance;
        }

        /// <summary>The object registered under the key, as page script reaches it.</summary>
        public static object GetScriptableObject(string scriptKey)
        {
            lock (scriptable) return scriptable.TryGetValue(scriptKey, out object instance) ? instance : null;
        }
    }
}

namespace System.Windows.Interop
{
    public class Content
    {
        public double ZoomFactor { get; set; } = 1.0;
    }

    public class SilverlightHost
    {
        public Content Content { get; } = new Content();
    }
}

namespace System.Windows.Input
{
    public static class FocusManager
    {
        internal static object Focused;
        public static object GetFocusedElement() => Focused;
    }
}

namespace System.Windows.Ink
{
    /// <summary>Ink strokes (the namespace the agent's files import; nothing of it is called).</summary>
    public sealed class StrokeCollection { }
}

namespace System.Windows.Media.Animation
{
    /// <summary>Animations (the namespace the agent's files import; nothing of it is called).</summary>
    public sealed class Storyboard { }
}

namespace System.Windows
{
    public struct Point
    {
        public Point(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
        public override string ToString() => X + "," + Y;
    }

    public struct Rect
    {
        public Rect(double x, double y, double width, double height) { X = x; Y = y; Width = width; Height = height; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public double Left => X;
        public double Top => Y;
        public bool Contains(Point p) => p.X >= X && p.X <= X + Width && p.Y >= Y && p.Y <= Y + Height;
        public override string ToString() => X + "," + Y + "," + Width + "," + Height;
    }

    public enum Visibility { Visible, Collapsed }

    public class RoutedEventArgs : EventArgs { }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class RoutedPropertyChangedEventArgs<T> : RoutedEventArgs
    {
        public RoutedPropertyChangedEventArgs(T oldValue, T newValue) { OldValue = oldValue; NewValue = newValue; }
        public T OldValue { get; }
        public T NewValue { get; }
    }

    public delegate void RoutedPropertyChangedEventHandler<T>(object sender, RoutedPropertyChangedEventArgs<T> e);

    public class DataTemplate { }

    /// <summary>An object of the UI thread that created it.</summary>
    public class DependencyObject
    {
        public Dispatcher Dispatcher { get; } = Dispatcher.Current;
    }

    public class UIElement : DependencyObject
    {
        internal UIElement VisualParent;
        internal double Left, Top;
        AutomationPeer peer;

        public Visibility Visibility { get; set; }
        public Transform RenderTransform { get; set; } = new TranslateTransform();

        internal virtual IList<UIElement> VisualChildren => new UIElement[0];

        /// <summary>The element's position in the application, without zoom: its offsets up the visual tree, and the offset of the popup that shows its tree.</summary>
        internal Point PositionInApp
        {
            get
            {
                double x = 0, y = 0;
                UIElement e = this;
                for (; e.VisualParent != null; e = e.VisualParent) { x += e.Left; y += e.Top; }
                x += e.Left; y += e.Top;
                if ((e as FrameworkElement)?.Parent is Popup popup)
                {
                    Point p = popup.PositionInApp;
                    x += p.X + popup.HorizontalOffset; y += p.Y + popup.VerticalOffset;
                }
                return new Point(x, y);
            }
        }

        /// <summary>
        /// Only the Left and Top offsets are summed and RenderTransform is ignored; Silverlight's
        /// TransformToVisual includes each element's render transform.
        /// </summary>
        public GeneralTransform TransformToVisual(UIElement visual)
        {
            Point mine = PositionInApp, theirs = visual != null ? visual.PositionInApp : new Point();
            return new TranslateTransform { X = mine.X - theirs.X, Y = mine.Y - theirs.Y };
        }

        protected virtual AutomationPeer OnCreateAutomationPeer() => null;
        internal AutomationPeer Peer => peer ?? (peer = OnCreateAutomationPeer());
    }

    public class FrameworkElement : UIElement
    {
        public string Name { get; set; }
        public DependencyObject Parent { get; internal set; }
        public double Width { get; set; }
        public double Height { get; set; }
        /// <summary>
        /// Width and Height default to 0 here, and ActualWidth and ActualHeight just echo them with
        /// no layout pass; in Silverlight, Width and Height default to NaN and the actual sizes
        /// come from layout.
        /// </summary>
        public double ActualWidth => Width;
        public double ActualHeight => Height;
    }

    public class AssemblyPart
    {
        public string Source { get; set; }
        public Assembly Load(Stream assemblyStream)
        {
            var bytes = new MemoryStream();
            assemblyStream.CopyTo(bytes);
            return Assembly.Load(bytes.ToArray());
        }
    }

    public class AssemblyPartCollection : List<AssemblyPart> { }

    public class Deployment
    {
        internal Deployment(Dispatcher dispatcher) { Dispatcher = dispatcher; }
        public static Deployment Current { get; internal set; }
        public Dispatcher Dispatcher { get; }
        public AssemblyPartCollection Parts { get; } = new AssemblyPartCollection();
    }

    public class Application
    {
        public static Application Current { get; internal set; }
        public UIElement RootVisual { get; set; }
        public System.Windows.Interop.SilverlightHost Host { get; } = new System.Windows.Interop.SilverlightHost();
        public event EventHandler Exit;
        internal void OnExit() => Exit?.Invoke(this, EventArgs.Empty);

        /// <summary>A file of the application's package, by its relative URI.</summary>
        public static System.Windows.Resources.StreamResourceInfo GetResourceStream(Uri uriResource) =>
            new System.Windows.Resources.StreamResourceInfo(File.OpenRead(Path.Combine(Silverlight.StandIn.Plugin.PackageFolder, uriResource.OriginalString)), null);
    }
}

namespace System.Windows.Media
{
    public class GeneralTransform
    {
        public virtual Point Transform(Point point) => point;
        public Rect TransformBounds(Rect rect)
        {
            Point p = Transform(new Point(rect.X, rect.Y));
            return new Rect(p.X, p.Y, rect.Width, rect.Height);
        }
    }

    public class Transform : GeneralTransform { }

    public class TranslateTransform : Transform
    {
        public double X { get; set; }
        public double Y { get; set; }
        public override Point Transform(Point point) => new Point(point.X + X, point.Y + Y);
    }

    public static class VisualTreeHelper
    {
        internal static readonly List<Popup> OpenPopups = new List<Popup>();

        public static int GetChildrenCount(DependencyObject reference) => (reference as UIElement)?.VisualChildren.Count ?? 0;
        public static DependencyObject GetChild(DependencyObject reference, int childIndex) => ((UIElement)reference).VisualChildren[childIndex];
        public static DependencyObject GetParent(DependencyObject reference) => (reference as UIElement)?.VisualParent;

        public static IEnumerable<Popup> GetOpenPopups()
        {
            lock (OpenPopups) return OpenPopups.ToList();
        }

        /// <summary>The elements of the subtree under the point, the topmost (last drawn) first.</summary>
        public static IEnumerable<UIElement> FindElementsInHostCoordinates(Point intersectingPoint, UIElement subtree)
        {
            var hits = new List<UIElement>();
            void Visit(UIElement e)
            {
                if (e.Visibility != Visibility.Visible) return;
                var fe = e as FrameworkElement;
                Point p = e.PositionInApp;
                // A hit is the plain box at the element's offsets, ignoring RenderTransform. An
                // element that is not a FrameworkElement is never hit, though its children are
                // still visited. Silverlight applies render transforms when hit testing.
                if (fe != null && new Rect(p.X, p.Y, fe.ActualWidth, fe.ActualHeight).Contains(intersectingPoint)) hits.Add(e);
                foreach (UIElement child in e.VisualChildren) Visit(child);
            }
            Visit(subtree);
            hits.Reverse();
            return hits;
        }
    }
}

namespace System.Windows.Documents
{
    public class Glyphs : FrameworkElement
    {
        public string UnicodeString { get; set; }
    }
}

namespace System.Windows.Controls
{
    public enum Orientation { Horizontal, Vertical }

    public class UIElementCollection : System.Collections.ObjectModel.Collection<UIElement>
    {
        readonly Panel owner;
        internal UIElementCollection(Panel owner) { this.owner = owner; }
        /// <summary>
        /// Insertion does not check whether the element already has a parent, and removing or
        /// replacing an item leaves VisualParent and Parent set; Silverlight throws
        /// InvalidOperationException for an element that is already a child elsewhere.
        /// </summary>
        protected override void InsertItem(int index, UIElement item)
        {
            item.VisualParent = owner;
            if (item is FrameworkElement fe) fe.Parent = owner;
            base.InsertItem(index, item);
        }
    }

    public class Panel : FrameworkElement
    {
        public Panel() { Children = new UIElementCollection(this); }
        public UIElementCollection Children { get; }
        internal override IList<UIElement> VisualChildren => Children;
    }

    /// <summary>Places its children at their left and top offsets.</summary>
    public class Canvas : Panel
    {
        /// <summary>
        /// The offset is stored on the element itself, and PositionInApp applies it whatever the
        /// parent's type; in Silverlight, Canvas.Left and Canvas.Top are attached properties that
        /// only a Canvas parent uses in layout.
        /// </summary>
        public static void SetLeft(UIElement element, double length) => element.Left = length;
        public static void SetTop(UIElement element, double length) => element.Top = length;
    }

    public class TextBlock : FrameworkElement
    {
        public string Text { get; set; }
    }

    public class ContentPresenter : FrameworkElement
    {
        public object Content { get; set; }
    }

    public class Control : FrameworkElement
    {
        public bool IsEnabled { get; set; } = true;

        public bool Focus()
        {
            // Only IsEnabled and Visibility are checked, and no GotFocus or LostFocus event is
            // raised; Silverlight's Focus also returns false when IsTabStop is false or the
            // control is not in the live visual tree.
            if (!IsEnabled || Visibility != Visibility.Visible) return false;
            System.Windows.Input.FocusManager.Focused = this;
            return true;
        }

        protected override AutomationPeer OnCreateAutomationPeer() => new FrameworkElementAutomationPeer(this);
    }

    /// <summary>Shows its content; content that is an element is its visual child.</summary>
    public class ContentControl : Control
    {
        object content;
        public DataTemplate ContentTemplate { get; set; }

        public object Content
        {
            get => content;
            set
            {
                content = value;
                if (value is UIElement e) { e.VisualParent = this; if (e is FrameworkElement fe) fe.Parent = this; }
            }
        }

        /// <summary>
        /// The content element is the direct and only visual child; in Silverlight, a
        /// ContentControl's visual child is the root of its control template, with the content
        /// further down under a ContentPresenter.
        /// </summary>
        internal override IList<UIElement> VisualChildren => content is UIElement e ? new[] { e } : new UIElement[0];
    }

    public class TextChangedEventArgs : RoutedEventArgs { }

    public delegate void TextChangedEventHandler(object sender, TextChangedEventArgs e);

    public class TextBox : Control
    {
        string text = "";
        public event TextChangedEventHandler TextChanged;

        public string Text
        {
            get => text;
            set { if (text != value) { text = value; TextChanged?.Invoke(this, new TextChangedEventArgs()); } }
        }

        protected override AutomationPeer OnCreateAutomationPeer() => new TextBoxAutomationPeer(this);
    }

    public class PasswordBox : Control
    {
        string password = "";
        public event RoutedEventHandler PasswordChanged;

        public string Password
        {
            get => password;
            set { if (password != value) { password = value; PasswordChanged?.Invoke(this, new RoutedEventArgs()); } }
        }
    }

    public class AutoCompleteBox : Control
    {
        string text = "";
        public event RoutedEventHandler TextChanged;

        public string Text
        {
            get => text;
            set { if (text != value) { text = value; TextChanged?.Invoke(this, new RoutedEventArgs()); } }
        }
    }

    public class SelectionChangedEventArgs : RoutedEventArgs
    {
        public SelectionChangedEventArgs(IList removedItems, IList addedItems) { RemovedItems = removedItems; AddedItems = addedItems; }
        public IList AddedItems { get; }
        public IList RemovedItems { get; }

        internal static SelectionChangedEventArgs Dates(DateTime? removed, DateTime? added) =>
            new SelectionChangedEventArgs(removed.HasValue ? new object[] { removed.Value } : new object[0], added.HasValue ? new object[] { added.Value } : new object[0]);
    }

    public class Calendar : Control
    {
        DateTime? selectedDate;
        public event EventHandler<SelectionChangedEventArgs> SelectedDatesChanged;

        public DateTime? SelectedDate
        {
            get => selectedDate;
            set
            {
                if (selectedDate == value) return;
                var e = SelectionChangedEventArgs.Dates(selectedDate, value);
                selectedDate = value;
                SelectedDatesChanged?.Invoke(this, e);
            }
        }
    }

    public class DatePicker : Control
    {
        DateTime? selectedDate;
        public event EventHandler<SelectionChangedEventArgs> SelectedDateChanged;

        public DateTime? SelectedDate
        {
            get => selectedDate;
            set
            {
                if (selectedDate == value) return;
                var e = SelectionChangedEventArgs.Dates(selectedDate, value);
                selectedDate = value;
                SelectedDateChanged?.Invoke(this, e);
            }
        }
    }

    public class Slider : RangeBase { }
}

namespace System.Windows.Controls.Primitives
{
    public class RangeBase : Control
    {
        double value;
        /// <summary>
        /// Changing Minimum or Maximum does not re-coerce Value here, though Silverlight re-coerces
        /// it; Silverlight's RangeBase also starts with Maximum 1, SmallChange 0.1 and LargeChange
        /// 1.
        /// </summary>
        public double Minimum { get; set; }
        public double Maximum { get; set; } = 100;
        public double SmallChange { get; set; } = 1;
        public double LargeChange { get; set; } = 10;
        public event RoutedPropertyChangedEventHandler<double> ValueChanged;

        public double Value
        {
            get => value;
            set
            {
                double coerced = Math.Max(Minimum, Math.Min(Maximum, value));
                if (coerced == this.value) return;
                double old = this.value;
                this.value = coerced;
                ValueChanged?.Invoke(this, new RoutedPropertyChangedEventArgs<double>(old, coerced));
            }
        }

        protected override AutomationPeer OnCreateAutomationPeer() => new RangeBaseAutomationPeer(this);
    }

    public enum ScrollEventType { SmallDecrement, SmallIncrement, LargeDecrement, LargeIncrement, ThumbPosition, ThumbTrack, First, Last, EndScroll }

    public class ScrollEventArgs : RoutedEventArgs
    {
        public ScrollEventArgs(double newValue, ScrollEventType scrollEventType) { NewValue = newValue; ScrollEventType = scrollEventType; }
        public double NewValue { get; }
        public ScrollEventType ScrollEventType { get; }
    }

    public delegate void ScrollEventHandler(object sender, ScrollEventArgs e);

    public class ScrollBar : RangeBase
    {
        public Orientation Orientation { get; set; } = Orientation.Vertical;
        public event ScrollEventHandler Scroll;

        /// <summary>The user moves the thumb: the value changes and Scroll is raised.</summary>
        public void ScrollTo(double value, ScrollEventType type)
        {
            Value = value;
            Scroll?.Invoke(this, new ScrollEventArgs(Value, type));
        }
    }

    /// <summary>Shows its child above the application while it is open; the child is the root of its own visual tree.</summary>
    public class Popup : FrameworkElement
    {
        UIElement child;
        bool isOpen;
        public double HorizontalOffset { get; set; }
        public double VerticalOffset { get; set; }

        public UIElement Child
        {
            get => child;
            set { child = value; if (value is FrameworkElement fe) fe.Parent = this; }
        }

        public bool IsOpen
        {
            get => isOpen;
            set
            {
                isOpen = value;
                lock (VisualTreeHelper.OpenPopups)
                {
                    VisualTreeHelper.OpenPopups.Remove(this);
                    if (value) VisualTreeHelper.OpenPopups.Add(this);
                }
            }
        }
    }
}

namespace System.Windows.Automation
{
    public enum PatternInterface { Invoke, Selection, Value, RangeValue, Scroll, ScrollItem, ExpandCollapse, Grid, GridItem, MultipleView, Window, SelectionItem, Dock, Table, TableItem, Toggle, Transform, Text }
    public enum ExpandCollapseState { Collapsed, Expanded, PartiallyExpanded, LeafNode }
    public enum ToggleState { Off, On, Indeterminate }
    public enum WindowVisualState { Normal, Maximized, Minimized }
    public enum WindowInteractionState { Running, Closing, ReadyForUserInteraction, BlockedByModalWindow, NotResponding }
    public enum DockPosition { Top, Left, Bottom, Right, Fill, None }
    public enum RowOrColumnMajor { RowMajor, ColumnMajor, Indeterminate }
    public enum SupportedTextSelection { None, Single, Multiple }
    public enum ScrollAmount { LargeDecrement, SmallDecrement, NoAmount, LargeIncrement, SmallIncrement }
}

namespace System.Windows.Automation.Text
{
    public enum TextPatternRangeEndpoint { Start, End }
    public enum TextUnit { Character, Format, Word, Line, Paragraph, Page, Document }
}

namespace System.Windows.Automation.Provider
{
    using System.Windows.Automation.Text;

    public interface IRawElementProviderSimple { }
    public interface IInvokeProvider { void Invoke(); }
    public interface ISelectionProvider { IRawElementProviderSimple[] GetSelection(); bool CanSelectMultiple { get; } bool IsSelectionRequired { get; } }
    public interface IValueProvider { void SetValue(string value); bool IsReadOnly { get; } string Value { get; } }
    public interface IRangeValueProvider { void SetValue(double value); bool IsReadOnly { get; } double LargeChange { get; } double Maximum { get; } double Minimum { get; } double SmallChange { get; } double Value { get; } }
    public interface IScrollProvider
    {
        void Scroll(ScrollAmount horizontalAmount, ScrollAmount verticalAmount);
        void SetScrollPercent(double horizontalPercent, double verticalPercent);
        bool HorizontallyScrollable { get; }
        double HorizontalScrollPercent { get; }
        double HorizontalViewSize { get; }
        bool VerticallyScrollable { get; }
        double VerticalScrollPercent { get; }
        double VerticalViewSize { get; }
    }
    public interface IScrollItemProvider { void ScrollIntoView(); }
    public interface IExpandCollapseProvider { void Collapse(); void Expand(); ExpandCollapseState ExpandCollapseState { get; } }
    public interface IGridProvider { int ColumnCount { get; } int RowCount { get; } IRawElementProviderSimple GetItem(int row, int column); }
    public interface IGridItemProvider { int Column { get; } int ColumnSpan { get; } IRawElementProviderSimple ContainingGrid { get; } int Row { get; } int RowSpan { get; } }
    public interface IMultipleViewProvider { int[] GetSupportedViews(); string GetViewName(int viewId); void SetCurrentView(int viewId); int CurrentView { get; } }
    public interface IWindowProvider
    {
        void Close();
        void SetVisualState(WindowVisualState state);
        bool WaitForInputIdle(int milliseconds);
        WindowInteractionState InteractionState { get; }
        bool IsModal { get; }
        bool IsTopmost { get; }
        bool Maximizable { get; }
        bool Minimizable { get; }
        WindowVisualState VisualState { get; }
    }
    public interface ISelectionItemProvider { void AddToSelection(); void RemoveFromSelection(); void Select(); bool IsSelected { get; } IRawElementProviderSimple SelectionContainer { get; } }
    public interface IDockProvider { void SetDockPosition(DockPosition dockPosition); DockPosition DockPosition { get; } }
    public interface ITableProvider { RowOrColumnMajor RowOrColumnMajor { get; } IRawElementProviderSimple[] GetColumnHeaders(); IRawElementProviderSimple[] GetRowHeaders(); }
    public interface ITableItemProvider { IRawElementProviderSimple[] GetColumnHeaderItems(); IRawElementProviderSimple[] GetRowHeaderItems(); }
    public interface IToggleProvider { void Toggle(); ToggleState ToggleState { get; } }
    public interface ITransformProvider { void Move(double x, double y); void Resize(double width, double height); void Rotate(double degrees); bool CanMove { get; } bool CanResize { get; } bool CanRotate { get; } }
    public interface ITextProvider
    {
        ITextRangeProvider[] GetSelection();
        ITextRangeProvider[] GetVisibleRanges();
        ITextRangeProvider RangeFromChild(IRawElementProviderSimple childElement);
        ITextRangeProvider RangeFromPoint(Point screenLocation);
        ITextRangeProvider DocumentRange { get; }
        SupportedTextSelection SupportedTextSelection { get; }
    }
    public interface ITextRangeProvider
    {
        void AddToSelection();
        ITextRangeProvider Clone();
        bool Compare(ITextRangeProvider range);
        int CompareEndpoints(TextPatternRangeEndpoint endpoint, ITextRangeProvider targetRange, TextPatternRangeEndpoint targetEndpoint);
        void ExpandToEnclosingUnit(TextUnit unit);
        ITextRangeProvider FindAttribute(int attributeId, object value, bool backward);
        ITextRangeProvider FindText(string text, bool backward, bool ignoreCase);
        object GetAttributeValue(int attributeId);
        double[] GetBoundingRectangles();
        IRawElementProviderSimple[] GetChildren();
        IRawElementProviderSimple GetEnclosingElement();
        string GetText(int maxLength);
        int Move(TextUnit unit, int count);
        void MoveEndpointByRange(TextPatternRangeEndpoint endpoint, ITextRangeProvider targetRange, TextPatternRangeEndpoint targetEndpoint);
        int MoveEndpointByUnit(TextPatternRangeEndpoint endpoint, TextUnit unit, int count);
        void RemoveFromSelection();
        void ScrollIntoView(bool alignToTop);
        void Select();
    }
}

namespace System.Windows.Automation.Peers
{
    public abstract class AutomationPeer
    {
        sealed class PeerProvider : IRawElementProviderSimple
        {
            internal readonly AutomationPeer Peer;
            internal PeerProvider(AutomationPeer peer) { Peer = peer; }
        }

        PeerProvider provider;

        /// <summary>The object of the pattern, or null where the element has none.</summary>
        public virtual object GetPattern(PatternInterface patternInterface) => null;
        public virtual bool IsControlElement() => true;
        protected IRawElementProviderSimple ProviderFromPeer(AutomationPeer peer) => peer.provider ?? (peer.provider = new PeerProvider(peer));
        protected AutomationPeer PeerFromProvider(IRawElementProviderSimple provider) => (provider as PeerProvider)?.Peer;
    }

    public class FrameworkElementAutomationPeer : AutomationPeer
    {
        public FrameworkElementAutomationPeer(FrameworkElement owner) { Owner = owner; }
        public UIElement Owner { get; }

        public static AutomationPeer CreatePeerForElement(UIElement element) => element.Peer;

        /// <summary>The provider of the owner's pattern, where the owner supports it.</summary>
        public override object GetPattern(PatternInterface patternInterface) =>
            patternInterface == PatternInterface.Value && this is IValueProvider || patternInterface == PatternInterface.RangeValue && this is IRangeValueProvider ? this : null;

        internal IRawElementProviderSimple Provider => ProviderFromPeer(this);
    }

    public class TextBoxAutomationPeer : FrameworkElementAutomationPeer, IValueProvider
    {
        public TextBoxAutomationPeer(TextBox owner) : base(owner) { }
        TextBox Box => (TextBox)Owner;
        /// <summary>
        /// Text is set with no enabled check, and IsReadOnly is always false; Silverlight's TextBox
        /// peer reports the box's IsReadOnly and throws ElementNotEnabledException for a disabled
        /// box.
        /// </summary>
        public void SetValue(string value) => Box.Dispatcher.Invoke(() => Box.Text = value);
        public bool IsReadOnly => false;
        public string Value => Box.Text;
    }

    public class RangeBaseAutomationPeer : FrameworkElementAutomationPeer, IRangeValueProvider
    {
        public RangeBaseAutomationPeer(RangeBase owner) : base(owner) { }
        RangeBase Range => (RangeBase)Owner;
        /// <summary>
        /// An out-of-range value is silently coerced by the Value setter; Silverlight's peer throws
        /// ElementNotEnabledException for a disabled control and ArgumentOutOfRangeException for a
        /// value outside Minimum to Maximum.
        /// </summary>
        public void SetValue(double value) => Range.Dispatcher.Invoke(() => Range.Value = value);
        public bool IsReadOnly => !Range.IsEnabled;
        public double LargeChange => Range.LargeChange;
        public double Maximum => Range.Maximum;
        public double Minimum => Range.Minimum;
        public double SmallChange => Range.SmallChange;
        public double Value => Range.Value;
    }
}
