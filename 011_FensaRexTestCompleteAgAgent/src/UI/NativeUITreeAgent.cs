/*
 * Presents the visual tree as a filtered tree of suitable elements and answers child, parent,
 * index, naming, hit-test and focus queries over it. Suitable elements are popups, elements whose
 * automation peer is a control element, and any Control when includeAllControls is set.
 * Child-walking queries go through NUIObject_EnumerateChildren, which passes a static visitor and
 * an object[] or List accumulator to NativeUIAgent.VisitVisualTreeOf. Visitors descend through
 * unsuitable elements and stop below suitable ones, so children are the nearest suitable
 * descendants. Parents are found by climbing raw parents to the nearest suitable one; null marks
 * the top level.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using FensaRex.TestComplete.AgAgent.Core;

namespace FensaRex.TestComplete.AgAgent.UI
{
    class NativeUITreeAgent
    {
        /// <summary>
        /// Suitable elements are nodes of the filtered tree. NonSuitableButCheckChildren marks
        /// elements that are skipped but whose descendants are still visited.
        /// </summary>
        internal enum Suitability
        {
            Suitable,
            NonSuitable,
            NonSuitableButCheckChildren
        }

        static NativeUIAgent.DelegateVisualTreeVisitor nuiObject_GetChildrenVisitor = NUIObject_GetChildrenVisitor;
        static NativeUIAgent.DelegateVisualTreeVisitor nuiObject_GetIndexVisitor = NUIObject_GetIndexVisitor;

        // Replacement of cgnkName
        const int cAgNUIObject_NamingPatternNone = 0;
        /// <summary>
        /// NUIObject_GetNamingPattern returns one of these three: by name alone, by class name and
        /// text, or by class name, text and sibling index.
        /// </summary>
        const int cAgNUIObject_NamingPatternByName = 1;
        const int cAgNUIObject_NamingPatternByClassAndText = 2;
        const int cAgNUIObject_NamingPatternByClassAndTextAndIndex = 3;

        // Replacement of cNUIElementNamingDataField
        const int cgnpCanUseName = 0;
        /// <summary>
        /// Slot indices into the object[] that NUIObject_GetNamingPattern builds and its visitor
        /// reads and updates. They must follow the order of that array initializer, whose length
        /// matches cgnpSize.
        /// </summary>
        const int cgnpAllowSiblingsWithSameName = 1;
        const int cgnpName = 2;
        const int cgnpType = 3;
        const int cgnpText = 4;
        const int cgnpSameName = 5;
        const int cgnpSameClassAndText = 6;
        const int cgnpSize = 7;

        static NativeUIAgent.DelegateVisualTreeVisitor nuiObject_GetNamingPatternVisitor = NUIObject_GetNamingPatternVisitor;

        /// <summary>
        /// One Popup that NUIObject_GetParent returns as the parent of elements attached to neither
        /// the root visual nor a popup. Such elements get a shared non-null parent instead of
        /// looking like top-level elements.
        /// </summary>
        static Popup parking = new Popup();

        /// <summary>
        /// When true, any Control counts as suitable, even one whose automation peer is missing or
        /// is not a control element.
        /// </summary>
        internal static bool includeAllControls = false;

        /// <summary>
        /// A null self means the top level: the root visual and each top-level open popup are
        /// visited in turn, as if they were one parent's children. fromRootToTopPopup picks the
        /// order: either the root first and then the popups from GetOpenPopupsReversed, or the
        /// popups from GetOpenPopups first and then the root. A non-null self has only its own
        /// subtree visited. Returns false as soon as one VisitVisualTreeOf call returns false,
        /// skipping the rest; NUIObject_GetIndex treats that false as the sign that its visitor
        /// stopped on the target.
        /// </summary>
        private static bool NUIObject_EnumerateChildren(NativeUIAgent.DelegateVisualTreeVisitor visitor, object visitorData, DependencyObject self, bool fromRootToTopPopup)
        {
            if (self == null)
            {
                if (fromRootToTopPopup)
                {
                    {
                        UIElement root = ApplicationAgent.Application_RootVisual(Application.Current);
                        if (root != null)
                        {
                            if (!NativeUIAgent.VisitVisualTreeOf(visitor, visitorData, root, true, false))
                                return false;
                        }
                    }
                    {
                        // NUIObject_GetChildren and NUIObject_GetIndex both take this branch, so
                        // they see the top-level elements in the same order.
                        var openPopups = NativeUIAgent.GetOpenPopupsReversed();
                        foreach (var popup in openPopups)
                        {
                            if (NativeUIAgent.IsTopLevelPopup(popup))
                            {
                                if (!NativeUIAgent.VisitVisualTreeOf(visitor, visitorData, popup, true, false))
                                    return false;
                            }
                        }
                    }
                }
                else
                {
                    {
                        // Reached from NUIObject_GetNamingPattern when self has no parent. The
                        // order here can change how soon its visitor stops, but not the pattern it
                        // picks.
                        var openPopups = NativeUIAgent.GetOpenPopups();
                        foreach (var popup in openPopups)
                        {
                            if (NativeUIAgent.IsTopLevelPopup(popup))
                            {
                                if (!NativeUIAgent.VisitVisualTreeOf(visitor, visitorData, popup, true, false))
                                    return false;
                            }
                        }
                    }
                    {
                        UIElement root = ApplicationAgent.Application_RootVisual(Application.Current);
                        if (root != null)
                        {
                            if (!NativeUIAgent.VisitVisualTreeOf(visitor, visitorData, root, true, false))
                                return false;
                        }
                    }
                }
            }
            else
            {
                if (!NativeUIAgent.VisitVisualTreeOf(visitor, visitorData, self, false, false))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Returns the nearest suitable descendants in visit order: the visitor adds a suitable
        /// element without entering it and passes through the others. For example, a subtree Panel
        /// → {Button, Panel → TextBox}, where neither panel has a control peer, gives [Button,
        /// TextBox]. A null self enumerates from the root visual and the open top-level popups
        /// instead.
        /// </summary>
        internal static List<DependencyObject> NUIObject_GetChildren(DependencyObject self)
        {
            //This method mimics behavior of full trust GetChildrenCount()
            List<DependencyObject> result = new List<DependencyObject>();
            NUIObject_EnumerateChildren(nuiObject_GetChildrenVisitor, result, self, true);
            return result;
        }

        private static NativeUIAgent.VisualTreeVisitResult NUIObject_GetChildrenVisitor(object data, DependencyObject current)
        {
            NativeUITreeAgent.Suitability cur = NUIObject_GetSuitability(current);

            if (cur == NativeUITreeAgent.Suitability.Suitable)
            {
                (data as List<DependencyObject>).Add(current);
                return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
            }
            else if (cur == NativeUITreeAgent.Suitability.NonSuitableButCheckChildren)
            {
                return NativeUIAgent.VisualTreeVisitResult.VisitChildren;
            }
            else
                return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
        }

        /// <summary>
        /// Returns self's zero-based position among the filtered siblings of exactly the same
        /// runtime type, counted in visit order under its parent (the top level when the parent is
        /// null). Returns -1 if the walk ends without reaching self. Example: siblings Button A,
        /// TextBox, Button B, with self = Button B. The count goes from -1 to 0 at A, the TextBox
        /// is skipped, the count reaches 1 at B and the visitor stops, so the result is 1.
        /// </summary>
        internal static int NUIObject_GetIndex(DependencyObject self)
        {
            DependencyObject parent = NUIObject_GetParent(self);
            object[] data;
            // Slot 0 holds the target and slot 1 the running count, which starts at -1 so the
            // first same-type sibling gets 0.
            data = new object[] { self, -1 };
            if (!NUIObject_EnumerateChildren(nuiObject_GetIndexVisitor, data, parent, true))
                return (int)data[1];
            else
                return -1;
        }

        private static NativeUIAgent.VisualTreeVisitResult NUIObject_GetIndexVisitor(object data, DependencyObject current)
        {
            NativeUITreeAgent.Suitability cur = NUIObject_GetSuitability(current);

            if (cur == NativeUITreeAgent.Suitability.NonSuitableButCheckChildren)
            {
                return NativeUIAgent.VisualTreeVisitResult.VisitChildren;
            }
            else if (cur == NativeUITreeAgent.Suitability.NonSuitable)
            {
                return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
            }

            object[] dataArray = data as object[];
            DependencyObject child = dataArray[0] as DependencyObject;
            Type childType = child.GetType();
            // Uses exact type equality, so subclasses of self's type are not counted as same-type
            // siblings.
            if (current.GetType().Equals(childType))
            {
                dataArray[1] = (int)dataArray[1] + 1;
                // The count is raised before the identity check, so self counts itself.
                // NUIObject_GetIndex reads the count only on a false return, which it expects from
                // this Stop.
                if (object.ReferenceEquals(current, child))
                {
                    return NativeUIAgent.VisualTreeVisitResult.Stop;
                }
            }
            return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
        }

        /// <summary>
        /// Chooses how self can be told apart from its filtered siblings by counting the siblings
        /// that share its name and those that share its class name and text. A suitable self is
        /// among its parent's children and counts itself, so a count above 1 means another sibling
        /// matches. A non-empty name with allowSiblingsWithSameName set returns ByName at once,
        /// without walking the siblings; an empty name turns naming off.
        /// </summary>
        internal static int NUIObject_GetNamingPattern(DependencyObject self, bool canUseName, bool allowSiblingsWithSameName)
        {
            string name = "";
            if (canUseName)
            {
                name = NUIObject_GetName(self);
                if (name == null) name = "";
                if (!string.IsNullOrEmpty(name))
                {
                    if (allowSiblingsWithSameName)
                        return cAgNUIObject_NamingPatternByName;
                }
                else
                    canUseName = false;
            }
            String type = self.GetType().Name;
            if (type == null) type = "";
            String text = NUIObject_GetText(self);
            if (text == null) text = "";
            var data = new object[] { canUseName, allowSiblingsWithSameName, name, type, text, 0, 0 };
            DependencyObject parent = NUIObject_GetParent(self);
            NUIObject_EnumerateChildren(nuiObject_GetNamingPatternVisitor, data, parent, false);
            int sameNameCount = (int)data[cgnpSameName];
            int sameClassAndTextCount = (int)data[cgnpSameClassAndText];
            int result;
            // Example with names usable and same-name siblings not allowed: self is a Button named
            // "ok" and one sibling is also named "ok", so sameNameCount is 2. If that sibling is
            // also a Button with the same text, sameClassAndTextCount is 2 and the result is
            // ByClassAndTextAndIndex; otherwise the count is 1 and the result is ByClassAndText. A
            // unique name gives ByName.
            if (canUseName)
            {
                if (sameNameCount > 1)
                {
                    if (sameClassAndTextCount > 1)
                        result = cAgNUIObject_NamingPatternByClassAndTextAndIndex;
                    else
                        result = cAgNUIObject_NamingPatternByClassAndText;
                }
                else
                    result = cAgNUIObject_NamingPatternByName;
            }
            else
            {
                if (sameClassAndTextCount > 1)
                    result = cAgNUIObject_NamingPatternByClassAndTextAndIndex;
                else
                    result = cAgNUIObject_NamingPatternByClassAndText;
            }
            return result;
        }

        /// <summary>
        /// Updates the two counters for each suitable sibling and does not descend below it, so
        /// only the nearest suitable descendants of the parent are compared.
        /// </summary>
        private static NativeUIAgent.VisualTreeVisitResult NUIObject_GetNamingPatternVisitor(object data, DependencyObject current)
        {
            NativeUITreeAgent.Suitability cur = NUIObject_GetSuitability(current);

            if (cur == NativeUITreeAgent.Suitability.NonSuitableButCheckChildren)
            {
                return NativeUIAgent.VisualTreeVisitResult.VisitChildren;
            }
            else if (cur == NativeUITreeAgent.Suitability.NonSuitable)
            {
                return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
            }

            object[] dataArray = data as object[];
            bool canUseName = (bool)dataArray[cgnpCanUseName];
            bool allowSiblingsWithSameName = (bool)dataArray[cgnpAllowSiblingsWithSameName];
            string name = (string)dataArray[cgnpName];
            string type = (string)dataArray[cgnpType];
            string text = (string)dataArray[cgnpText];
            int sameName = (int)dataArray[cgnpSameName];
            int sameClassAndText = (int)dataArray[cgnpSameClassAndText];

            if (canUseName)
            {
                string currentName = NUIObject_GetName(current);
                if (currentName == null) currentName = "";
                if (currentName == name)
                    sameName++;
            }
            // Class is compared by the short type name, so types with the same name from different
            // namespaces count as the same class.
            String currentType = current.GetType().Name;
            if (currentType == null) currentType = "";
            String currentText = NUIObject_GetText(current);
            if (currentText == null) currentText = "";
            if (currentType == type && currentText == text)
                sameClassAndText++;
            dataArray[cgnpSameName] = sameName;
            dataArray[cgnpSameClassAndText] = sameClassAndText;
            // performance efficient termination check
            if (canUseName)
            {
                // The pattern is settled only once both a second sibling of the same name and one
                // of the same class and text are counted.
                if (!(allowSiblingsWithSameName == true)) // allowSiblingsWithSameName == 0
                    if (sameName > 1 && sameClassAndText > 1)
                        return NativeUIAgent.VisualTreeVisitResult.Stop;
            }
            // Without a usable name, only the class-and-text count matters, and a second match
            // already settles ByClassAndTextAndIndex.
            if (!canUseName)
            {
                if (sameClassAndText > 1)
                    return NativeUIAgent.VisualTreeVisitResult.Stop;
            }

            return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
        }

        /// <summary>
        /// Elements that are not UIElements have no name or text here and compare as empty strings.
        /// </summary>
        private static string NUIObject_GetName(DependencyObject self)
        {
            if (self is UIElement)
                return UIElementAgent.UIElement_GetName(self as UIElement);
            else
                return String.Empty;
        }

        private static string NUIObject_GetText(DependencyObject self)
        {
            if (self is UIElement)
                return UIElementAgent.UIElement_GetText(self as UIElement);
            else
                return String.Empty;
        }

        /// <summary>
        /// Returns the nearest suitable ancestor found through raw parents from
        /// NativeUIAgent.GetParent. Null means self is at the top level: the root visual, an open
        /// popup with no raw parent, or an element whose ancestor chain reaches the root with no
        /// suitable node. When the chain ends elsewhere, the parent is the popup from
        /// FindDirectPopupParent if there is one, otherwise the parking popup.
        /// </summary>
        internal static DependencyObject NUIObject_GetParent(DependencyObject self)
        {
            UIElement root = ApplicationAgent.Application_RootVisual(Application.Current);

            DependencyObject parent = NativeUIAgent.GetParent(self);

            if (parent == null)
            {
                if (object.ReferenceEquals(root, self))
                    return null;
                Popup popup = NativeUIAgent.FindDirectPopupParent(self);
                if (popup != null)
                    return popup;
                if (NativeUIAgent.IsOpenPopup(self))
                    return null;
                return parking;
            }
            DependencyObject foundParent = parent;
            while (true)
            {
                // The first suitable raw ancestor wins. Popups are always suitable, so a Popup in
                // the chain ends the climb.
                if (NUIObject_IsSuitable(foundParent))
                    return foundParent;
                DependencyObject nextParent = NativeUIAgent.GetParent(foundParent);
                if (nextParent == null)
                    break;
                else
                    foundParent = nextParent;
            }
            if (object.ReferenceEquals(root, foundParent))
                return null;
            Popup popup2 = NativeUIAgent.FindDirectPopupParent(foundParent);
            if (popup2 != null)
                return popup2;
            return parking;
        }

        /// <summary>
        /// Checks run in order: with includeAllControls any Control qualifies, then any Popup
        /// qualifies. Otherwise a UIElement qualifies only if CreatePeerForElement gives a peer
        /// whose IsControlElement is true. Everything else, including non-UIElements, is skipped
        /// but still has its descendants searched.
        /// </summary>
        private static Suitability NUIObject_GetSuitability(DependencyObject self)
        {
            if (self is UIElement)
            {
                if (includeAllControls)
                    if (self is Control)
                        return NativeUITreeAgent.Suitability.Suitable;
                if (self is Popup)
                    return NativeUITreeAgent.Suitability.Suitable;
                System.Windows.Automation.Peers.AutomationPeer peer = System.Windows.Automation.Peers.FrameworkElementAutomationPeer.CreatePeerForElement(self as UIElement);
                if (peer != null)
                    if (peer.IsControlElement())
                        return NativeUITreeAgent.Suitability.Suitable;
            }
            return NativeUITreeAgent.Suitability.NonSuitableButCheckChildren; // not suitable but check children
        }

        private static bool NUIObject_IsSuitable(DependencyObject self)
        {
            Suitability suitability = NUIObject_GetSuitability(self);
            return suitability == NativeUITreeAgent.Suitability.Suitable;
        }

        /// <summary>
        /// Finds the suitable element at the point, then climbs NUIObject_GetParent from it.
        /// Returns true once self is reached, and false when the climb hits null or nothing is at
        /// the point.
        /// </summary>
        internal static bool NUIObject_HitTestInApp(DependencyObject self, int leftInApp, int topInApp)
        {
            DependencyObject target = GetNUIObjectFromPoint(leftInApp, topInApp);
            if (target == null)
                return false;

            DependencyObject curr = target;
            while (true)
            {
                if (object.ReferenceEquals(curr, self))
                    return true;
                DependencyObject parent = NUIObject_GetParent(curr);
                if (parent == null) // Are we at top of ROOT ancestors?
                    return false;
                curr = parent;
            }
        }

        /// <summary>
        /// left and top are divided by the host zoom factor to get app coordinates, e.g. (300, 150)
        /// at zoom 1.5 becomes (200, 100). Open popups are searched first, each with the deep
        /// search from its child, and the first hit wins. Only then is the root visual searched,
        /// and only shallowly.
        /// </summary>
        internal static DependencyObject GetNUIObjectFromPoint(double left, double top)
        {
            double zoomFactor = ApplicationAgent.Application_Host_Content_ZoomFactor(Application.Current);
            Point pointInApp = new Point(left / zoomFactor, top / zoomFactor);

            // In FullTrust AgAgent, local VisualTreeHelper.HitTest doesn't get popup window. Let's emulate
            //   more native behavior, which gets KeyTip windows, popup windows, winform windows.
            IEnumerable<Popup> openPopups = NativeUIAgent.GetOpenPopups();
            foreach (Popup popup in openPopups)
            {
                UIElement popupRoot = UIElementAgent.Popup_Child(popup);
                if (popupRoot != null)
                {
                    DependencyObject found = GetNUIObjectFromPointFromRootDeep(pointInApp, popupRoot);
                    if (found != null)
                        return found;
                }
            }
            UIElement root = ApplicationAgent.Application_RootVisual(Application.Current);
            if (root == null)
                return null;
            return GetNUIObjectFromPointFromRoot(pointInApp, root);
        }

        /// <summary>
        /// Returns null unless the root's own app rect contains the point. Otherwise it takes the
        /// first suitable element in the order FindElementsInHostCoordinates returns them. The root
        /// is accepted as it is, while any other element must also have an app rect containing the
        /// point.
        /// </summary>
        private static DependencyObject GetNUIObjectFromPointFromRoot(Point pointInApp, UIElement root)
        {
            // Let's see if the parent even contains the point.
            Rect parentRect = UIElementAgent.UIElement_GetRectInApp(root, false);
            if (!parentRect.Contains(pointInApp))
                return null;
            IEnumerable<UIElement> result = VisualTreeHelper.FindElementsInHostCoordinates(pointInApp, root);
            foreach (UIElement element in result)
            {
                if (NUIObject_IsSuitable(element))
                {
                    if (object.ReferenceEquals(root, element))
                    {
                        return element;
                    }
                    else
                    {
                        Rect childRect = UIElementAgent.UIElement_GetRectInApp(element, false);
                        if (childRect.Contains(pointInApp))
                            return element;
                    }
                }
            }
            return null;
        }

        static NativeUIAgent.DelegateVisualTreeVisitor getNUIObjectFromPointFromRootDeepVisitor = GetNUIObjectFromPointFromRootDeepVisitor;

        /// <summary>
        /// Finds from root, but searching is done deeply. This is to get around DateTimePicker popup children
        /// are not reported by HitTest in Popup window.
        /// It is best to use this deep search only for popup windows, because we can get a lot redundant
        /// closed/hidden popup windows whose children will be hitTestVisible, resulting in wrong result after
        /// several expander expansion/closing.
        /// </summary>
        /// <param name="pointInApp"></param>
        /// <param name="root"></param>
        /// <returns></returns>
        private static DependencyObject GetNUIObjectFromPointFromRootDeep(Point pointInApp, UIElement root)
        {
            // The shallow search runs first. Only on a miss are the nearest suitable descendants
            // of root visited, each given its own shallow search, until one hits.
            DependencyObject shallow = GetNUIObjectFromPointFromRoot(pointInApp, root);
            if (shallow != null)
                return shallow;
            var data = new object[] { pointInApp, null };
            NUIObject_EnumerateChildren(getNUIObjectFromPointFromRootDeepVisitor, data, root, false);
            if (data[1] != null)
                return data[1] as DependencyObject;
            else
                return null;
        }

        private static NativeUIAgent.VisualTreeVisitResult GetNUIObjectFromPointFromRootDeepVisitor(object data, DependencyObject current)
        {
            NativeUITreeAgent.Suitability cur = NUIObject_GetSuitability(current);

            if (cur == NativeUITreeAgent.Suitability.NonSuitableButCheckChildren) // Not suitable but continue
            {
                return NativeUIAgent.VisualTreeVisitResult.VisitChildren;
            }
            else if (cur == NativeUITreeAgent.Suitability.NonSuitable)
            {
                return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
            }

            if (current is UIElement)
            {
                object[] dataArray = data as object[];
                Point pointInApp = (Point)dataArray[0];
                // A miss stores null, so slot 1 stays null until some descendant hits and Stop
                // ends the walk.
                dataArray[1] = GetNUIObjectFromPointFromRoot(pointInApp, current as UIElement);
                if (dataArray[1] != null)
                    return NativeUIAgent.VisualTreeVisitResult.Stop;
                //else it goes further to the next
            }
            return NativeUIAgent.VisualTreeVisitResult.NoVisitChildren;
        }

        /// <summary>
        /// Returns the focused element when it is suitable, otherwise its nearest suitable
        /// ancestor, which may be null at the top level or may be the parking popup.
        /// </summary>
        internal static DependencyObject GetFocusedNUIObject()
        {
            // Keyboard.FocusedElement doesn't work - always NULL
            object elem = FocusManager.GetFocusedElement();
            if (elem == null)
                return null;
            if (!(elem is DependencyObject))
                return null;
            DependencyObject result = elem as DependencyObject;
            if (NUIObject_IsSuitable(result))
                return result;
            else
                return NUIObject_GetParent(result);
        }

        /// <summary>
        /// Builds diagnostic tags in a fixed order. For example, an open Popup without a framework
        /// parent that gets an automation peer yields "[Open popup][Top-level popup][UIA]".
        /// Non-UIElements yield an empty string.
        /// </summary>
        internal static String NUIObject_GetAdditionalInformation(DependencyObject self)
        {
            String result = "";
            if (self is UIElement)
            {
                if (self is Popup)
                {
                    if ((self as Popup).IsOpen)
                        result += "[Open popup]";
                    else
                        result += "[Non-open popup]";
                    if (UIElementAgent.FrameworkElement_Parent(self as Popup) == null)
                        result += "[Top-level popup]";
                }
                if (self is Control)
                    result += "[Control]";
                if (System.Windows.Automation.Peers.FrameworkElementAutomationPeer.CreatePeerForElement(self as UIElement) != null)
                    result += "[UIA]";
            }
            return result;
        }
    }
}
