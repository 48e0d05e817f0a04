/*
 * Wraps one object and exposes UI Automation provider operations as flat public methods and
 * properties, each named after an interface and a member. Every member casts the stored source
 * with `as` to the matching provider interface and forwards the call, passing arguments and
 * results through unchanged. Supports is a static test over PatternInterface values that needs no
 * instance and never looks at a source. The only state is the source reference set in the
 * constructor. Nothing checks that the source implements an interface, so callers must pick
 * members that match what the source really implements.
 */
using System;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Automation.Text;

namespace FensaRex.TestComplete.AgAgent.UI
{
    /// <summary>
    /// Members come in groups, one group per provider interface, and the prefix of each member name
    /// tells which interface it casts to. If the source lacks that interface, `as` yields null and
    /// the forwarded call throws NullReferenceException instead of an InvalidCastException. Results
    /// that are themselves providers, such as IRawElementProviderSimple or ITextRangeProvider, are
    /// returned raw and are not wrapped in a new UIAFakeProvider.
    /// </summary>
    public class UIAFakeProvider
    {
        /// <summary>
        /// Returns true for exactly eighteen PatternInterface values, one for each group of
        /// forwarding members below, with Text mapping to the ITextProvider group. It does not tell
        /// whether a given source implements that pattern; it only tells whether this wrapper has
        /// members for it.
        /// </summary>
        internal static bool Supports(PatternInterface patternInterface)
        {
            // A plain chain of equality tests, so any value not listed, including values added to
            // the enum later, gives false. For example, PatternInterface.Toggle gives true, while
            // a pattern without a group of members here gives false.
            return (patternInterface == PatternInterface.Invoke
                || PatternInterface.Selection == patternInterface
                || PatternInterface.Value == patternInterface
                || PatternInterface.RangeValue == patternInterface
                || PatternInterface.Scroll == patternInterface
                || PatternInterface.ScrollItem == patternInterface
                || PatternInterface.ExpandCollapse == patternInterface
                || PatternInterface.Grid == patternInterface
                || PatternInterface.GridItem == patternInterface
                || PatternInterface.MultipleView == patternInterface
                || PatternInterface.Window == patternInterface
                || PatternInterface.SelectionItem == patternInterface
                || PatternInterface.Dock == patternInterface
                || PatternInterface.Table == patternInterface
                || PatternInterface.TableItem == patternInterface
                || PatternInterface.Toggle == patternInterface
                || PatternInterface.Transform == patternInterface
                || PatternInterface.Text == patternInterface);
        }

        /// <summary>
        /// Set once in the constructor and never reassigned, so one wrapper always forwards to the
        /// same object. It may be null, because nothing rejects null, and then every forwarding
        /// member throws.
        /// </summary>
        private Object source;
        /// <summary>
        /// Internal, so only code in this assembly can create wrappers, although any caller that
        /// holds one can use the public members.
        /// </summary>
        internal UIAFakeProvider(Object source)
        {
            this.source = source;
        }

        /// <summary>
        /// Hands back the same reference that was passed to the constructor, without a cast, so
        /// callers can inspect or cast it themselves.
        /// </summary>
        public Object GetSource()
        {
            return source;
        }

        // IInvokeProvider members

        public void IInvokeProvider_Invoke()
        {
            (source as IInvokeProvider).Invoke();
        }

        // ISelectionProvider members

        public IRawElementProviderSimple[] ISelectionProvider_GetSelection()
        {
            // Returns the array from the source as is. Each element is a raw provider, and an
            // empty array means nothing is selected.
            return (source as ISelectionProvider).GetSelection();
        }
        /// <summary>
        /// Like every property here, this is read through on each access and never cached, so it
        /// always shows the source's current state.
        /// </summary>
        public Boolean ISelectionProvider_CanSelectMultiple
        {
            get { return (source as ISelectionProvider).CanSelectMultiple; }
        }
        public Boolean ISelectionProvider_IsSelectionRequired
        {
            get { return (source as ISelectionProvider).IsSelectionRequired; }
        }

        // IValueProvider members

        public void IValueProvider_SetValue(String value)
        {
            (source as IValueProvider).SetValue(value);
        }
        /// <summary>
        /// Reads straight through to the source, so a control that becomes read-only later shows
        /// that on the next read.
        /// </summary>
        public Boolean IValueProvider_IsReadOnly
        {
            get { return (source as IValueProvider).IsReadOnly; }
        }
        public String IValueProvider_Value
        {
            get { return (source as IValueProvider).Value; }
        }

        // IRangeValueProvider members

        public void IRangeValueProvider_SetValue(Double value)
        {
            (source as IRangeValueProvider).SetValue(value);
        }
        public Boolean IRangeValueProvider_IsReadOnly
        {
            get { return (source as IRangeValueProvider).IsReadOnly; }
        }
        public Double IRangeValueProvider_LargeChange
        {
            get { return (source as IRangeValueProvider).LargeChange; }
        }
        public Double IRangeValueProvider_Maximum
        {
            get { return (source as IRangeValueProvider).Maximum; }
        }
        public Double IRangeValueProvider_Minimum
        {
            get { return (source as IRangeValueProvider).Minimum; }
        }
        public Double IRangeValueProvider_SmallChange
        {
            get { return (source as IRangeValueProvider).SmallChange; }
        }
        public Double IRangeValueProvider_Value
        {
            get { return (source as IRangeValueProvider).Value; }
        }

        // IScrollProvider members

        public void IScrollProvider_Scroll(ScrollAmount horizontalAmount, ScrollAmount verticalAmount)
        {
            (source as IScrollProvider).Scroll(horizontalAmount, verticalAmount);
        }
        /// <summary>
        /// The two percentages go to the source unchanged. Range checks, and any special value
        /// meaning no change on an axis, are left to the source's implementation.
        /// </summary>
        public void IScrollProvider_SetScrollPercent(Double horizontalPercent, Double verticalPercent)
        {
            (source as IScrollProvider).SetScrollPercent(horizontalPercent, verticalPercent);
        }
        public Boolean IScrollProvider_HorizontallyScrollable
        {
            get { return (source as IScrollProvider).HorizontallyScrollable; }
        }
        public Double IScrollProvider_HorizontalScrollPercent
        {
            get { return (source as IScrollProvider).HorizontalScrollPercent; }
        }
        public Double IScrollProvider_HorizontalViewSize
        {
            get { return (source as IScrollProvider).HorizontalViewSize; }
        }
        public Boolean IScrollProvider_VerticallyScrollable
        {
            get { return (source as IScrollProvider).VerticallyScrollable; }
        }
        public Double IScrollProvider_VerticalScrollPercent
        {
            get { return (source as IScrollProvider).VerticalScrollPercent; }
        }
        public Double IScrollProvider_VerticalViewSize
        {
            get { return (source as IScrollProvider).VerticalViewSize; }
        }

        // IScrollItemProvider members

        public void IScrollItemProvider_ScrollIntoView()
        {
            (source as IScrollItemProvider).ScrollIntoView();
        }

        // IExpandCollapseProvider members

        public void IExpandCollapseProvider_Collapse()
        {
            (source as IExpandCollapseProvider).Collapse();
        }
        public void IExpandCollapseProvider_Expand()
        {
            (source as IExpandCollapseProvider).Expand();
        }
        public ExpandCollapseState IExpandCollapseProvider_ExpandCollapseState
        {
            get { return (source as IExpandCollapseProvider).ExpandCollapseState; }
        }

        // IGridProvider members

        public Int32 IGridProvider_ColumnCount
        {
            get { return (source as IGridProvider).ColumnCount; }
        }
        public Int32 IGridProvider_RowCount
        {
            get { return (source as IGridProvider).RowCount; }
        }
        /// <summary>
        /// Row and column are passed unchanged and are not checked against RowCount or ColumnCount.
        /// Out-of-range handling is left to the source.
        /// </summary>
        public IRawElementProviderSimple IGridProvider_GetItem(Int32 row, Int32 column)
        {
            return (source as IGridProvider).GetItem(row, column);
        }

        // IGridItemProvider members

        public Int32 IGridItemProvider_Column
        {
            get { return (source as IGridItemProvider).Column; }
        }
        public Int32 IGridItemProvider_ColumnSpan
        {
            get { return (source as IGridItemProvider).ColumnSpan; }
        }
        /// <summary>
        /// Gives the grid provider as a raw IRawElementProviderSimple. To use grid members on it, a
        /// caller would wrap it in another UIAFakeProvider.
        /// </summary>
        public IRawElementProviderSimple IGridItemProvider_ContainingGrid
        {
            get { return (source as IGridItemProvider).ContainingGrid; }
        }
        public Int32 IGridItemProvider_Row
        {
            get { return (source as IGridItemProvider).Row; }
        }
        public Int32 IGridItemProvider_RowSpan
        {
            get { return (source as IGridItemProvider).RowSpan; }
        }

        // IMultipleViewProvider members

        public Int32[] IMultipleViewProvider_GetSupportedViews()
        {
            return (source as IMultipleViewProvider).GetSupportedViews();
        }
        /// <summary>
        /// The view ids accepted here are expected to come from
        /// IMultipleViewProvider_GetSupportedViews on the same source. The wrapper does not check
        /// this itself.
        /// </summary>
        public string IMultipleViewProvider_GetViewName(Int32 viewId)
        {
            return (source as IMultipleViewProvider).GetViewName(viewId);
        }
        public void IMultipleViewProvider_SetCurrentView(Int32 viewId)
        {
            (source as IMultipleViewProvider).SetCurrentView(viewId);
        }
        public Int32 IMultipleViewProvider_CurrentView
        {
            get { return (source as IMultipleViewProvider).CurrentView; }
        }

        // IWindowProvider members

        public void IWindowProvider_Close()
        {
            (source as IWindowProvider).Close();
        }
        public void IWindowProvider_SetVisualState(WindowVisualState state)
        {
            (source as IWindowProvider).SetVisualState(state);
        }
        /// <summary>
        /// The source decides whether and how long to block on the given milliseconds. The wrapper
        /// adds no timeout of its own.
        /// </summary>
        public Boolean IWindowProvider_WaitForInputIdle(Int32 milliseconds)
        {
            return (source as IWindowProvider).WaitForInputIdle(milliseconds);
        }
        public WindowInteractionState IWindowProvider_InteractionState
        {
            get { return (source as IWindowProvider).InteractionState; }
        }
        public Boolean IWindowProvider_IsModal
        {
            get { return (source as IWindowProvider).IsModal; }
        }
        public Boolean IWindowProvider_IsTopmost
        {
            get { return (source as IWindowProvider).IsTopmost; }
        }
        public Boolean IWindowProvider_Maximizable
        {
            get { return (source as IWindowProvider).Maximizable; }
        }
        public Boolean IWindowProvider_Minimizable
        {
            get { return (source as IWindowProvider).Minimizable; }
        }
        public WindowVisualState IWindowProvider_VisualState
        {
            get { return (source as IWindowProvider).VisualState; }
        }

        // ISelectionItemProvider members

        public void ISelectionItemProvider_AddToSelection()
        {
            (source as ISelectionItemProvider).AddToSelection();
        }
        public void ISelectionItemProvider_RemoveFromSelection()
        {
            (source as ISelectionItemProvider).RemoveFromSelection();
        }
        public void ISelectionItemProvider_Select()
        {
            (source as ISelectionItemProvider).Select();
        }
        public Boolean ISelectionItemProvider_IsSelected
        {
            get { return (source as ISelectionItemProvider).IsSelected; }
        }
        /// <summary>
        /// The container comes back as a raw provider, so reaching its ISelectionProvider members
        /// means wrapping that object in a new UIAFakeProvider.
        /// </summary>
        public IRawElementProviderSimple ISelectionItemProvider_SelectionContainer
        {
            get { return (source as ISelectionItemProvider).SelectionContainer; }
        }

        // IDockProvider members

        public void IDockProvider_SetDockPosition(DockPosition dockPosition)
        {
            (source as IDockProvider).SetDockPosition(dockPosition);
        }
        public DockPosition IDockProvider_DockPosition
        {
            get { return (source as IDockProvider).DockPosition; }
        }

        // ITableProvider members

        public RowOrColumnMajor ITableProvider_RowOrColumnMajor
        {
            get { return (source as ITableProvider).RowOrColumnMajor; }
        }
        /// <summary>
        /// Header providers come back in the order the source returns them. The wrapper does not
        /// copy, sort or wrap them.
        /// </summary>
        public IRawElementProviderSimple[] ITableProvider_GetColumnHeaders()
        {
            return (source as ITableProvider).GetColumnHeaders();
        }
        public IRawElementProviderSimple[] ITableProvider_GetRowHeaders()
        {
            return (source as ITableProvider).GetRowHeaders();
        }

        // ITableItemProvider members

        public IRawElementProviderSimple[] ITableItemProvider_GetColumnHeaderItems()
        {
            // Same pass-through behaviour as the table-level header methods, applied to one cell's
            // own header items.
            return (source as ITableItemProvider).GetColumnHeaderItems();
        }
        public IRawElementProviderSimple[] ITableItemProvider_GetRowHeaderItems()
        {
            return (source as ITableItemProvider).GetRowHeaderItems();
        }

        // IToggleProvider members

        public void IToggleProvider_Toggle()
        {
            (source as IToggleProvider).Toggle();
        }
        public ToggleState IToggleProvider_ToggleState
        {
            get { return (source as IToggleProvider).ToggleState; }
        }

        // ITransformProvider members

        public void ITransformProvider_Move(Double x, Double y)
        {
            (source as ITransformProvider).Move(x, y);
        }
        public void ITransformProvider_Resize(Double width, Double height)
        {
            (source as ITransformProvider).Resize(width, height);
        }
        public void ITransformProvider_Rotate(Double degrees)
        {
            (source as ITransformProvider).Rotate(degrees);
        }
        public Boolean ITransformProvider_CanMove
        {
            get { return (source as ITransformProvider).CanMove; }
        }
        public Boolean ITransformProvider_CanResize
        {
            get { return (source as ITransformProvider).CanResize; }
        }
        public Boolean ITransformProvider_CanRotate
        {
            get { return (source as ITransformProvider).CanRotate; }
        }

        // ITextProvider members

        public ITextRangeProvider[] ITextProvider_GetSelection()
        {
            return (source as ITextProvider).GetSelection();
        }
        public ITextRangeProvider[] ITextProvider_GetVisibleRanges()
        {
            return (source as ITextProvider).GetVisibleRanges();
        }
        /// <summary>
        /// The child provider is handed to the source unchanged. If it is a UIAFakeProvider instead
        /// of a real provider, only the source decides how that is treated.
        /// </summary>
        public ITextRangeProvider ITextProvider_RangeFromChild(IRawElementProviderSimple childElement)
        {
            return (source as ITextProvider).RangeFromChild(childElement);
        }
        /// <summary>
        /// Point is System.Windows.Point here. The location goes to the source in whatever
        /// coordinates the caller uses, because the wrapper does no conversion.
        /// </summary>
        public ITextRangeProvider ITextProvider_RangeFromPoint(Point screenLocation)
        {
            return (source as ITextProvider).RangeFromPoint(screenLocation);
        }
        /// <summary>
        /// Gives the raw range covering the whole document. Calling the ITextRangeProvider members
        /// below on it needs a new wrapper built around that range.
        /// </summary>
        public ITextRangeProvider ITextProvider_DocumentRange
        {
            get { return (source as ITextProvider).DocumentRange; }
        }
        public SupportedTextSelection ITextProvider_SupportedTextSelection
        {
            get { return (source as ITextProvider).SupportedTextSelection; }
        }

        // ITextRangeProvider  members

        public void ITextRangeProvider_AddToSelection()
        {
            (source as ITextRangeProvider).AddToSelection();
        }
        /// <summary>
        /// The clone is returned unwrapped, so the wrapper and the returned range are separate
        /// objects, and later calls through this wrapper still act on the original range.
        /// </summary>
        public ITextRangeProvider ITextRangeProvider_Clone()
        {
            return (source as ITextRangeProvider).Clone();
        }
        /// <summary>
        /// The argument must be a raw ITextRangeProvider. Passing another range needs GetSource or
        /// an unwrapped value, not a UIAFakeProvider.
        /// </summary>
        public Boolean ITextRangeProvider_Compare(ITextRangeProvider range)
        {
            return (source as ITextRangeProvider).Compare(range);
        }
        /// <summary>
        /// The integer from the source is passed through unchanged. Callers read only its sign,
        /// where negative means before, zero means equal and positive means after.
        /// </summary>
        public Int32 ITextRangeProvider_CompareEndpoints(TextPatternRangeEndpoint endpoint, ITextRangeProvider targetRange, TextPatternRangeEndpoint targetEndpoint)
        {
            return (source as ITextRangeProvider).CompareEndpoints(endpoint, targetRange, targetEndpoint);
        }
        public void ITextRangeProvider_ExpandToEnclosingUnit(TextUnit unit)
        {
            (source as ITextRangeProvider).ExpandToEnclosingUnit(unit);
        }
        /// <summary>
        /// Argument order is attribute id, value, then direction, matching the interface member
        /// exactly. A null result from the source is passed through.
        /// </summary>
        public ITextRangeProvider ITextRangeProvider_FindAttribute(Int32 attributeId, Object value, Boolean backward)
        {
            return (source as ITextRangeProvider).FindAttribute(attributeId, value, backward);
        }
        public ITextRangeProvider ITextRangeProvider_FindText(String text, Boolean backward, Boolean ignoreCase)
        {
            return (source as ITextRangeProvider).FindText(text, backward, ignoreCase);
        }
        public Object ITextRangeProvider_GetAttributeValue(Int32 attributeId)
        {
            return (source as ITextRangeProvider).GetAttributeValue(attributeId);
        }
        /// <summary>
        /// Gives the source's flat array of doubles unchanged, four values per rectangle. For
        /// example, two rectangles give an array of length eight.
        /// </summary>
        public Double[] ITextRangeProvider_GetBoundingRectangles()
        {
            return (source as ITextRangeProvider).GetBoundingRectangles();
        }
        public IRawElementProviderSimple[] ITextRangeProvider_GetChildren()
        {
            return (source as ITextRangeProvider).GetChildren();
        }
        public IRawElementProviderSimple ITextRangeProvider_GetEnclosingElement()
        {
            return (source as ITextRangeProvider).GetEnclosingElement();
        }
        /// <summary>
        /// maxLength is passed unchanged, so any meaning the source gives to negative values also
        /// holds here.
        /// </summary>
        public String ITextRangeProvider_GetText(Int32 maxLength)
        {
            return (source as ITextRangeProvider).GetText(maxLength);
        }
        /// <summary>
        /// Returns the source's count of units actually moved. This can be less in size than the
        /// count asked for when the range reaches the document's edge, as a count of 5 giving 3
        /// near the end.
        /// </summary>
        public Int32 ITextRangeProvider_Move(TextUnit unit, Int32 count)
        {
            return (source as ITextRangeProvider).Move(unit, count);
        }
        public void ITextRangeProvider_MoveEndpointByRange(TextPatternRangeEndpoint endpoint, ITextRangeProvider targetRange, TextPatternRangeEndpoint targetEndpoint)
        {
            (source as ITextRangeProvider).MoveEndpointByRange(endpoint, targetRange, targetEndpoint);
        }
        /// <summary>
        /// Like Move, but only the chosen endpoint moves, and the return value is the number of
        /// units it really moved.
        /// </summary>
        public Int32 ITextRangeProvider_MoveEndpointByUnit(TextPatternRangeEndpoint endpoint, TextUnit unit, Int32 count)
        {
            return (source as ITextRangeProvider).MoveEndpointByUnit(endpoint, unit, count);
        }
        public void ITextRangeProvider_RemoveFromSelection()
        {
            (source as ITextRangeProvider).RemoveFromSelection();
        }
        /// <summary>
        /// alignToTop is passed on unchanged, and the source decides how the range is aligned when
        /// it scrolls it into view.
        /// </summary>
        public void ITextRangeProvider_ScrollIntoView(Boolean alignToTop)
        {
            (source as ITextRangeProvider).ScrollIntoView(alignToTop);
        }
        public void ITextRangeProvider_Select()
        {
            (source as ITextRangeProvider).Select();
        }
     }
}
