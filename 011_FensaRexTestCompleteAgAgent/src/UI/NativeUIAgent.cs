using System;
using System.Collections.Generic;
using System.Text;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls.Primitives;
using FensaRex.TestComplete.AgAgent.Core;

namespace FensaRex.TestComplete.AgAgent.UI
{
    /// <summary>
    /// Static helpers that walk the Silverlight visual tree, reaching into popup content as well,
    /// and work out which top-level surface (root visual or top-level popup) holds an element.
    /// </summary>
    internal class NativeUIAgent
    {
        /// <summary>
        /// Called once per visited element. The return value decides whether the walk goes into
        /// that element's children, skips them, or ends at once.
        /// </summary>
        internal delegate VisualTreeVisitResult DelegateVisualTreeVisitor(object data, DependencyObject current);

        internal enum VisualTreeVisitResult
        {
            VisitChildren,
            NoVisitChildren,
            Stop
        }

        /// <summary>
        /// Depth-first, pre-order walk. Returns false only when some visitor returned Stop, and
        /// that false is passed up through every recursive level so the whole walk ends.
        /// NoVisitChildren skips only the current subtree and still returns true. When visitParent
        /// is false, the parent itself is not passed to the visitor, but its children are.
        /// </summary>
        static internal bool VisitVisualTreeOf(DelegateVisualTreeVisitor visitor, object visitorData, DependencyObject parent, bool visitParent, bool visitNotOpenPopups)
        {
            VisualTreeVisitResult visitRes;
            if (visitParent)
            {
                visitRes = visitor(visitorData, parent);
                if (visitRes == VisualTreeVisitResult.NoVisitChildren)
                {
                    return true;
                }
                if (visitRes == VisualTreeVisitResult.Stop)
                {
                    return false;
                }
            }

            int childrenNum = 0;
            int childrenCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < childrenCount; i++)
            {
                // Getting or visiting a child can throw. The empty catch skips only that child, so
                // one bad element does not end the walk of its siblings. A Stop result is not
                // affected by this, because it is returned and not thrown.
                try
                {
                    DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                    if (child != null)    // Note, SL 4.0 has a bug which allow the VisualTreeHelper.GetChildrenCount to
                    {   // return a positive number, however the child must be null
                        childrenNum++;
                        if (VisitVisualTreeOf(visitor, visitorData, child, true, visitNotOpenPopups) == false)
                        {
                            return false;
                        }
                    }
                }
                catch{}
            }

            // A popup's content is not among its visual children, so it is reached through its
            // Child instead. This runs only when no non-null visual child was found, so content
            // that is already in the visual tree is not visited twice. A closed popup is entered
            // only when visitNotOpenPopups is set.
            if (childrenNum == 0 && parent is Popup)
            {
                Popup popup = parent as Popup;
                if (popup.IsOpen || visitNotOpenPopups)
                {
                    UIElement child = UIElementAgent.Popup_Child(parent as Popup);
                    if (child != null)
                    {
                        if (VisitVisualTreeOf(visitor, visitorData, child, true, visitNotOpenPopups) == false)
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        internal static DependencyObject GetParent(DependencyObject child)
        {
            return VisualTreeHelper.GetParent(child);
        }

        /// <summary>
        /// Climbs visual parents until there are none left. An element that has no parent is
        /// returned as is. For content shown in a popup, the climb ends at the popup's child, not
        /// at the popup.
        /// </summary>
        internal static DependencyObject FindTopParent(DependencyObject child)
        {
            DependencyObject current = child;

            for (; ; )
            {
                DependencyObject parent = GetParent(current);
                if (parent == null)
                {
                    return current;
                }
                current = parent;
            }
        }

        /// <summary>
        /// Lock object guarding the one-time reflection lookup and its cached result.
        /// </summary>
        static object sync = new object();
        static bool needFindGetOpenPopupsMethod = true;
        static MethodInfo getOpenPopupsMethod = null;
        /// <summary>
        /// Checks by reflection whether the running runtime exposes VisualTreeHelper.GetOpenPopups.
        /// The lookup runs only once, and the result is cached under the lock. When the method is
        /// missing, every popup query below returns an empty list rather than failing.
        /// </summary>
        internal static bool DoesRuntimeSupportsGetOpenPopups()
        {
            bool retVal = false;
            lock (sync)
            {
                if (needFindGetOpenPopupsMethod == true)
                {
                    getOpenPopupsMethod = typeof(VisualTreeHelper).GetMethod("GetOpenPopups",
                        BindingFlags.Public | BindingFlags.Static);

                    needFindGetOpenPopupsMethod = false;
                }
                retVal = getOpenPopupsMethod != null;
            }

            return retVal;
        }

        internal static IEnumerable<Popup> GetOpenPopups()
        {
            if (DoesRuntimeSupportsGetOpenPopups() == false)
            {
                return new List<Popup>();
            }

            // Invoked by reflection with no arguments, because the method is static. The result is
            // cast straight to IEnumerable<Popup>.
            return (IEnumerable<Popup>)getOpenPopupsMethod.Invoke(null, new object[0]);
        }

        internal static IEnumerable<Popup> GetOpenPopupsReversed()
        {
            if (DoesRuntimeSupportsGetOpenPopups() == false)
            {
                return new List<Popup>();
            }

            // Copies the result into a list so it can be reversed, giving the order opposite to
            // GetOpenPopups.
            List<Popup> openPopups = new List<Popup>(NativeUIAgent.GetOpenPopups());
            openPopups.Reverse();

            return openPopups;
        }

        /// <summary>
        /// Acts like GetOpenPopups starts searching from the child, but try to find only an open popup, which has this child as its visual tree root
        /// </summary>
        /// <param name="child"></param>
        /// <returns>Opened popup form hwich the child is its visual tree root</returns>
        internal static Popup FindDirectPopupParent(DependencyObject child)
        {
            // Only open popups are searched. For a closed popup, or a child that is no popup's
            // direct Child, the result is null.
            IEnumerable<Popup> openPopups = GetOpenPopups();

            Popup retVal = null;
            foreach (Popup popup in openPopups)
            {
                DependencyObject popupChild = UIElementAgent.Popup_Child(popup);
                if (popupChild != null && object.ReferenceEquals(popupChild, child))
                {
                    retVal = popup;
                    break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Checks the state of the passed object
        /// </summary>
        /// <param name="p"></param>
        /// <returns>Returns true if the object is an open popup</returns>
        internal static bool IsOpenPopup(DependencyObject p)
        {
            // Compares by reference against the runtime's list of open popups. When GetOpenPopups
            // is unsupported, the result is always false.
            IEnumerable<Popup> openPopups = NativeUIAgent.GetOpenPopups();
            foreach (Popup popup in openPopups)
            {
                if (object.ReferenceEquals(p, popup))
                {
                    return true;
                }
            }

            return false;
        }

        internal static bool IsTopLevelPopup(Popup p)
        {
            // A popup that has no logical (framework) parent is treated as top level, whatever its
            // visual position.
            return UIElementAgent.FrameworkElement_Parent(p) == null;
        }

        internal enum FindTopRenderingComponentResult
        {
            /// <summary>
            /// ..there was no such object in a visual tree (which is imposible)
            /// </summary>
            NotFound,
            /// <summary>
            /// ..object is located in the application root visual
            /// </summary>
            RootVisual,
            /// <summary>
            /// ..object is located in a popup, which is not a child of another popup
            /// </summary>
            TopLevelPopup
        }
        /// <summary>
        /// Finds the top-level surface that renders the element. First it climbs to the element's
        /// visual root. If that root is the application's root visual, the search is done.
        /// Otherwise the root must be the Child of an open popup. If that popup has a logical
        /// parent, the climb starts again from that parent, which handles nested popups. If the
        /// popup has none, it is the answer. A root that belongs to no open popup gives NotFound
        /// with a null component. The loop ends only if the chain of popup parents eventually
        /// reaches the root visual or a popup without a parent.
        /// </summary>
        internal static FindTopRenderingComponentResult FindTopRenderingComponent(
            System.Windows.DependencyObject child, out System.Windows.UIElement component)
        {
            System.Windows.UIElement rootVisual = ApplicationAgent.Application_RootVisual(System.Windows.Application.Current);
            System.Windows.DependencyObject current = child;

            for (; ; )
            {
                DependencyObject topParent = FindTopParent(current);
                if(object.ReferenceEquals(rootVisual, topParent))
                {   // Object is located in the root visual
                    component = rootVisual;
                    return FindTopRenderingComponentResult.RootVisual;
                }
                else
                {   // Object is located in an open popup that should be or is child of another popup
                    Popup componentPopup = FindDirectPopupParent(topParent);
                    if(componentPopup != null)
                    {
                        DependencyObject next = UIElementAgent.FrameworkElement_Parent(componentPopup);
                        if (next != null)
                        {   // popup is a child of another popup
                            current = next;
                        }
                        else
                        {   // popup is the root of its visual tree and is not a child of other popup
                            // that means we have found the desired component
                            component = componentPopup;
                            return FindTopRenderingComponentResult.TopLevelPopup;
                        }
                    }
                    else
                    {   // The popup is not opened. Error!
                        component = null;
                        return FindTopRenderingComponentResult.NotFound;
                    }
                }
            }
        }
        
        #region For tests
        internal static void PrintVisualTree()
        {
            IEnumerable<Popup> openPopups = NativeUIAgent.GetOpenPopups();

            foreach (Popup popup in openPopups)
            {
                PrintVisualTreeFor(popup);
            }

            UIElement rootVisual = ApplicationAgent.Application_RootVisual(System.Windows.Application.Current);
            if (rootVisual != null)
            {
                PrintVisualTreeFor(rootVisual);
            }
        }

        /// <summary>
        /// The builder is filled but not returned or written anywhere, so this call has no visible
        /// output.
        /// </summary>
        internal static void PrintVisualTreeFor(DependencyObject root)
        {
            StringBuilder builder = new StringBuilder();
            CollectVisualTreeFor(root, builder, 0);
        }

        static void NUIObject_GetInformationBlock(DependencyObject self, StringBuilder builder, int level)
        {
            for (int i = 0; i < level; i++)
            {
                builder.Append("---");
            }

            builder.Append(self.GetType().FullName);
            builder.AppendLine(NativeUITreeAgent.NUIObject_GetAdditionalInformation(self));
        }

        /// <summary>
        /// Same traversal as VisitVisualTreeOf, with the same null-child and thrown-exception
        /// handling. Popup content is added only when there are no visual children, but unlike the
        /// visitor, it is included here even for a closed popup. Each nesting level adds "---" to
        /// the indent, so depth 2 prints "------".
        /// </summary>
        static void CollectVisualTreeFor(DependencyObject parent, StringBuilder builder, int level)
        {
            NUIObject_GetInformationBlock(parent, builder, level);
            int childrenNum = 0;
            int childrenCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < childrenCount; i++)
            {
                try
                {
                    DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                    if (child != null)
                    {   // Note, SL 4.0 has a bug which allow the VisualTreeHelper.GetChildrenCount to
                        // return a positive number, however the child must be null
                        childrenNum++;
                        CollectVisualTreeFor(child, builder, level + 1);
                    }
                }
                catch { }
            }

            if (childrenNum == 0 && parent is Popup)
            {
                UIElement child = UIElementAgent.Popup_Child(parent as Popup);
                if (child != null)
                {
                    CollectVisualTreeFor(child, builder, level + 1);
                }
            }
        }
        #endregion
    }
}
