/*
 * Exposes queries about WPF objects to COM clients and makes each query run on the thread that
 * owns the object. The constructor creates one WPFServices_Internal and binds an instance delegate
 * to each of its query methods by name. Each public query casts its COM argument to a WPF type,
 * calls the internal method directly when CheckAccess succeeds, and otherwise passes the bound
 * delegate to WPFInvoker.SyncInvoke on the object's Dispatcher at
 * WPFServices_Internal._dispatcherPriority. Queries with out parameters read their values back
 * from the argument array after SyncInvoke returns. Initialize, CanHookObjectBeCreated, the two
 * template options and GetWindows call the internal object on the calling thread.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows;
using System.Windows.Media;
using System.Windows.Threading;
using System.Windows.Documents;
using System.Windows.Media.Animation;

namespace FensaRex.TestComplete8.Hook
{
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.Guid("4D682FAE-3A89-46f6-95B5-4BC4B9F0C77E")]
    [SuppressUnmanagedCodeSecurity]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class WPFServices
    {
        /// <summary>
        /// This is the single internal instance that every delegate below is bound to, so direct
        /// calls and calls marshaled to a dispatcher reach the same object.
        /// </summary>
        WPFServices_Internal _services;

        /// <summary>
        /// Each delegate is bound to _services in the constructor and reused on every call, because
        /// SyncInvoke needs a Delegate it can queue and call through DynamicInvoke.
        /// </summary>
        private Delegate _getParent_Delegate;
        private Delegate _getChildren_Delegate;
        private Delegate _areDescendantAndAncestor_Delegate;
        private Delegate _isTCTreeNode_Delegate;
        private Delegate _isVisualRoot_Delegate;
        private Delegate _objectToTCNode_Delegate;
        private Delegate _objectToFullTCNode_Delegate;
        private Delegate _getTCNodeName_Delegate;
        private Delegate _getTCNodeCaption_Delegate;
        private Delegate _getTCNodeIndex_Delegate;
        private Delegate _getTCNodeIndex2_Delegate;
        private Delegate _getObjectText_Delegate;
        private Delegate _getNMProperties_Delegate;
        private Delegate _getTemplatedParent_Delegate;
        private Delegate _getControlLocationInfo_Delegate;
        private Delegate _hitTest_Delegate;
        private Delegate _getTextElementWindowRect_Delegate;
        private Delegate _getTCNodeParents_Delegate;
        private Delegate _isObjectOrVisualChildUnderPoint_Delegate;
        private Delegate _isTCNodeVisible_Delegate;

        /// <summary>
        /// These signatures must match the WPFServices_Internal methods of the same names, because
        /// CreateDelegate binds by name and by these types.
        /// </summary>
        private delegate DependencyObject GetParent_Delegate(DependencyObject obj);
        private delegate DependencyObject[] GetChildren_Delegate(DependencyObject obj, bool improvedOrder);
        /// <summary>
        /// When this is called through DynamicInvoke, the out parameters are returned by
        /// overwriting slots in the argument array.
        /// </summary>
        private delegate void GetTCNodeParents_Delegate(DependencyObject obj, out DependencyObject parent, out IntPtr parentWindow);
        private delegate bool IsAncestor_Delegate(DependencyObject obj, DependencyObject ancestorPretender);
        private delegate DependencyObject GetTemplatedParent_Delegate(FrameworkElement obj);
        private delegate bool IsTCTreeNode_Delegate(DependencyObject obj);
        private delegate bool IsVisualRoot_Delegate(Visual obj);
        private delegate Visual VisualToTCNode_Delegate(Visual obj);
        private delegate DependencyObject ObjectToTCNode_Delegate(DependencyObject obj);
        private delegate DependencyObject ObjectToFullTCNode_Delegate(DependencyObject obj);
        private delegate string GetTCNodeName_Delegate(DependencyObject obj);
        private delegate string GetTCNodeCaption_Delegate(DependencyObject obj);
        private delegate int GetTCNodeIndex_Delegate(DependencyObject obj);
        private delegate string GetObjectText_Delegate(DependencyObject obj);
        private delegate void GetControlLocationInfo_Delegate(FrameworkElement fe,
                      out IntPtr window, out double[] vertexes, out double actualWidth, out double actualHeight);
        private delegate NMSchema GetNMProperties_Delegate(DependencyObject obj, bool allowNames);
        private delegate DependencyObject HitTest_Delegate(DispatcherObject obj, int screenX, int screenY, bool ignoreHitTestVisibility);
        private delegate Rect GetTextElementWindowRect_Delegate(TextElement te);
        private delegate bool IsObjectOrVisualChildUnderPoint_Delegate(FrameworkElement fe, int screenX, int screenY);
        private delegate bool IsTCNodeVisible_Delegate(UIElement obj);

        /// <summary>
        /// All delegates are created once per WPFServices instance, and each binding is independent
        /// of the others.
        /// </summary>
        public WPFServices()
        {
            _services = new WPFServices_Internal();

            // A missing or mismatched internal method makes CreateDelegate throw here, when the
            // object is constructed, not on first use.
            _getParent_Delegate = Delegate.CreateDelegate(typeof(GetParent_Delegate), _services, "GetParent");
            _getChildren_Delegate = Delegate.CreateDelegate(typeof(GetChildren_Delegate), _services, "GetChildren");
            _isTCTreeNode_Delegate = Delegate.CreateDelegate(typeof(IsTCTreeNode_Delegate), _services, "IsTCTreeNode");
            _isVisualRoot_Delegate = Delegate.CreateDelegate(typeof(IsVisualRoot_Delegate), _services, "IsVisualRoot");
            _objectToFullTCNode_Delegate = Delegate.CreateDelegate(typeof(ObjectToFullTCNode_Delegate), _services, "ObjectToFullTCNode");
            _objectToTCNode_Delegate = Delegate.CreateDelegate(typeof(ObjectToTCNode_Delegate), _services, "ObjectToTCNode");
            _getTCNodeName_Delegate = Delegate.CreateDelegate(typeof(GetTCNodeName_Delegate), _services, "GetTCNodeName");
            _getTCNodeCaption_Delegate = Delegate.CreateDelegate(typeof(GetTCNodeCaption_Delegate), _services, "GetTCNodeCaption");
            _getTCNodeIndex_Delegate =
                Delegate.CreateDelegate(typeof(GetTCNodeIndex_Delegate), _services, "GetTCNodeIndex");
            // Reuses GetTCNodeIndex_Delegate because GetTCNodeIndex2 takes and returns the same
            // types as GetTCNodeIndex.
            _getTCNodeIndex2_Delegate =
                Delegate.CreateDelegate(typeof(GetTCNodeIndex_Delegate), _services, "GetTCNodeIndex2");
            _getNMProperties_Delegate =
                Delegate.CreateDelegate(typeof(GetNMProperties_Delegate), _services, "GetNMProperties");
            _getObjectText_Delegate =
                Delegate.CreateDelegate(typeof(GetObjectText_Delegate), _services, "GetObjectText");
            _getTemplatedParent_Delegate =
                Delegate.CreateDelegate(typeof(GetTemplatedParent_Delegate), _services, "GetTemplatedParent");
            _areDescendantAndAncestor_Delegate =
                Delegate.CreateDelegate(typeof(IsAncestor_Delegate), _services, "AreDescendantAndAncestor");
            _getControlLocationInfo_Delegate =
                Delegate.CreateDelegate(typeof(GetControlLocationInfo_Delegate), _services, "GetControlLocationInfo");
            _hitTest_Delegate =
                Delegate.CreateDelegate(typeof(HitTest_Delegate), _services, "HitTest");
            _getTextElementWindowRect_Delegate =
                Delegate.CreateDelegate(typeof(GetTextElementWindowRect_Delegate), _services, "GetTextElementWindowRect");
            _getTCNodeParents_Delegate =
                Delegate.CreateDelegate(typeof (GetTCNodeParents_Delegate), _services, "GetTCNodeParents");
            _isObjectOrVisualChildUnderPoint_Delegate =
                Delegate.CreateDelegate(typeof (IsObjectOrVisualChildUnderPoint_Delegate), _services,
                                        "IsObjectOrVisualChildUnderPoint");
            _isTCNodeVisible_Delegate =
                Delegate.CreateDelegate(typeof(IsTCNodeVisible_Delegate), _services, "IsTCNodeVisible");
        }

        /// <summary>
        /// Forwarded on the calling thread, with no CheckAccess or dispatcher hop.
        /// </summary>
        public void Initialize(bool simplifiedTree)
        {
            _services.Initialize(simplifiedTree);
        }

        /// <summary>
        /// Forwarded as is on the calling thread; the argument is not cast or checked against any
        /// Dispatcher here.
        /// </summary>
        public bool CanHookObjectBeCreated([MarshalAs(UnmanagedType.Interface)] object obj)
        {
            return _services.CanHookObjectBeCreated(obj);
        }


        /// <summary>
        /// DependencyObject[] converts to object[] by array covariance, so the marshaled result
        /// casts back to object[]; COM receives it as a SAFEARRAY of IUnknown, and improvedOrder is
        /// false on both paths.
        /// </summary>
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UNKNOWN)]
        public object[] GetChildren([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            // The cast throws InvalidCastException if the COM object is not a DependencyObject,
            // and each cast in the queries below behaves the same way.
            var d = (DependencyObject)dependencyObject;

            // On the owning thread the internal method runs directly; otherwise the work is queued
            // on d.Dispatcher and this thread blocks until it finishes or SyncInvoke throws
            // EMethodCallFailed.
            if (d.CheckAccess())
                return _services.GetChildren(d, false);
            else
                return (object[]) WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                        _getChildren_Delegate, new object[] {d, false});
        }

        [return: MarshalAs(UnmanagedType.Interface)]
        public object GetParent([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject) dependencyObject;

            if (d.CheckAccess())
            {
                return _services.GetParent(d);
            }
            else
                return WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                             _getParent_Delegate, new object[] {d});
        }

        /// <summary>
        /// Only descendantPretender decides the thread: both the access check and the dispatcher
        /// hop use its Dispatcher, and ancestorPretender is just cast and passed along.
        /// </summary>
        public bool AreDescendantAndAncestor(
            [MarshalAs(UnmanagedType.Interface)] object descendantPretender,
            [MarshalAs(UnmanagedType.Interface)] object ancestorPretender)
        {
            var d = (DependencyObject) descendantPretender;

            if (d.CheckAccess())
            {
                return _services.AreDescendantAndAncestor(d, (DependencyObject) ancestorPretender);
            }
            else
                return (bool)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                           _areDescendantAndAncestor_Delegate, new object[] { d, (DependencyObject)ancestorPretender });
        }

        [return: MarshalAs(UnmanagedType.Interface)]
        public object GetTemplatedParent([MarshalAs(UnmanagedType.Interface)] object frameworkElement)
        {
            var fe = (FrameworkElement)frameworkElement;

            if (fe.CheckAccess())
            {
                return _services.GetTemplatedParent(fe);
            }
            else
                return WPFInvoker.SyncInvoke(fe.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                             _getTemplatedParent_Delegate, new object[] { fe });
        }


        public bool IsTCTreeNode([MarshalAs(UnmanagedType.Interface)]object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;

            if (d.CheckAccess())
                return _services.IsTCTreeNode(d);
            else
                return (bool)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                   _isTCTreeNode_Delegate, new object[] { d });
        }

        /// <summary>
        /// parent comes back as a COM interface and parentWindow as a raw handle, both filled
        /// through one call to the internal method.
        /// </summary>
        public void GetTCNodeParents([MarshalAs(UnmanagedType.Interface)]object dependencyObject, [MarshalAs(UnmanagedType.Interface)]out object parent, out IntPtr parentWindow)
        {
            var d = dependencyObject as DependencyObject;

            if (d.CheckAccess())
            {
                DependencyObject dp;
                _services.GetTCNodeParents(d, out dp, out parentWindow);
                parent = dp;
                return;
            }

            // Slots 1 and 2 start as placeholders; DynamicInvoke copies the out values assigned
            // during the call into those slots, and they are read after SyncInvoke returns.
            var parameters = new object[] { d, null, IntPtr.Zero };
            WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority, _getTCNodeParents_Delegate, parameters);
            parent = parameters[1];
            parentWindow = (IntPtr)parameters[2];
        }


        /// <summary>
        /// The argument must be a Visual, which is narrower than the DependencyObject cast used by
        /// the tree queries.
        /// </summary>
        public bool IsVisualRoot([MarshalAs(UnmanagedType.Interface)] object visual)
        {
            var v = (Visual)visual;

            if (v.CheckAccess())
                return _services.IsVisualRoot(v);
            else
                return (bool)WPFInvoker.SyncInvoke(v.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                           _isVisualRoot_Delegate, new object[] { v });
        }

        /// <summary>
        /// Both node conversions return whatever object the internal method produces, marshaled to
        /// COM as an interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        public object ObjectToFullTCNode([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;

            if (d.CheckAccess())
                return _services.ObjectToFullTCNode(d);
            else
                return WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                             _objectToFullTCNode_Delegate, new object[] { d });
        }

        [return: MarshalAs(UnmanagedType.Interface)]
        public object ObjectToTCNode([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;

            if (d.CheckAccess())
                return _services.ObjectToTCNode(d);
            else
                return WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                             _objectToTCNode_Delegate, new object[] { d });
        }

        public string GetTCNodeName([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;
            
            if (d.CheckAccess())
                return _services.GetTCNodeName(d);
            else
                return (string)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                     _getTCNodeName_Delegate, new object[] { d });
        }

        public string GetTCNodeCaption([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;

            if (d.CheckAccess())
                return _services.GetTCNodeCaption(d);
            else
                return (string)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                     _getTCNodeCaption_Delegate, new object[] { d });
        }

        /// <summary>
        /// Both index queries share one delegate type and the same marshaling; only the bound
        /// internal method differs.
        /// </summary>
        public int GetTCNodeIndex([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;
            
            if (d.CheckAccess())
                return _services.GetTCNodeIndex(d);
            else
                return (int)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                  _getTCNodeIndex_Delegate, new object[] { d });
        }

        public int GetTCNodeIndex2([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;

            if (d.CheckAccess())
                return _services.GetTCNodeIndex2(d);
            else
                return (int)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                  _getTCNodeIndex2_Delegate, new object[] { d });
        }

        /// <summary>
        /// allowNames is boxed into the argument array next to d, so the dispatcher thread receives
        /// the same flag the caller passed.
        /// </summary>
        public NMSchema GetNMProperties([MarshalAs(UnmanagedType.Interface)] object obj, bool allowNames)
        {
            var d = (DependencyObject)obj;

            if (d.CheckAccess())
                return _services.GetNMProperties(d, allowNames);
            else
                return (NMSchema)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                  _getNMProperties_Delegate, new object[] { d, allowNames });
        }

        /// <summary>
        /// The text is built on the owning thread, and a string is returned whichever path runs.
        /// </summary>
        public string GetObjectText([MarshalAs(UnmanagedType.Interface)] object dependencyObject)
        {
            var d = (DependencyObject)dependencyObject;
            
            if (d.CheckAccess())
                return _services.GetObjectText(d);
            else
                return (string)WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority,
                                                     _getObjectText_Delegate, new object[] { d });
        }


        /// <summary>
        /// The window handle, the vertex array and the two sizes are filled by one call to the
        /// internal method, so all four come from the same moment on the owning thread.
        /// </summary>
        public void GetControlLocationInfo([MarshalAs(UnmanagedType.Interface)] object frameworkElement, out IntPtr window, 
                                           out double[] vertexesInWindowCoordinates, out double actualWidth, out double actualHeight)
        {
            var fe = (FrameworkElement) frameworkElement;

            if (fe.CheckAccess())
            {
                _services.GetControlLocationInfo(fe, out window, out vertexesInWindowCoordinates, out actualWidth, out actualHeight);
            }
            else
            {
                // Slots 1 to 4 start as IntPtr.Zero, null, 0.0 and 0.0, and DynamicInvoke
                // overwrites them with the out values; the unboxing below depends on those exact
                // types.
                var parameters = new object[] {fe, IntPtr.Zero, null, 0.0, 0.0};
                WPFInvoker.SyncInvoke(fe.Dispatcher, WPFServices_Internal._dispatcherPriority, _getControlLocationInfo_Delegate, parameters);
                vertexesInWindowCoordinates = (double[]) parameters[2];
                window = (IntPtr) parameters[1];
                actualWidth = (double) parameters[3];
                actualHeight = (double) parameters[4];
            }
        }


        /// <summary>
        /// Forwarded with the value untouched on the calling thread, with no dispatcher check;
        /// SetShownItemsTemplatesOption below does the same.
        /// </summary>
        public void SetShownTemplatesOption(object value)
        {
            _services.SetShownTemplatesOption(value);
        }

        public void SetShownItemsTemplatesOption(object value)
        {
            _services.SetShownItemsTemplatesOption(value);
        }

        /// <summary>
        /// Any DispatcherObject is accepted: its Dispatcher chooses the thread, and the screen
        /// coordinates and flag are boxed into the argument array unchanged.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        public object HitTest([MarshalAs(UnmanagedType.Interface)] object dispatcherObject, int screenX, int screenY, bool ignoreHitTestVisibility)
        {
            var d = (DispatcherObject)dispatcherObject;

            if (d.CheckAccess())
            {
                return _services.HitTest(d, screenX, screenY, ignoreHitTestVisibility);
            }
            else
                return WPFInvoker.SyncInvoke(d.Dispatcher, WPFServices_Internal._dispatcherPriority, _hitTest_Delegate, new object[] {d, screenX, screenY, ignoreHitTestVisibility});
        }

        /// <summary>
        /// The TextElement is taken as a typed parameter, and the Rect result is split into four
        /// doubles for the COM caller.
        /// </summary>
        public void GetTextElementWindowRect(TextElement te, out double left, out double top, out double width, out double height)
        {
            Rect r;
            if (te.CheckAccess())
            {
               r = _services.GetTextElementWindowRect(te);
            }
            else
            {
               r = (Rect) WPFInvoker.SyncInvoke(te.Dispatcher, WPFServices_Internal._dispatcherPriority, _getTextElementWindowRect_Delegate, new object [] { te });                
            }
            
            // Both paths end here, copying the Rect into the out values; for example, Rect(10, 20,
            // 100, 30) gives left 10, top 20, width 100 and height 30.
            left = r.Left;
            top = r.Top;
            width = r.Width;
            height = r.Height;
        }

        /// <summary>
        /// The screen coordinates pass through unchanged on both paths, and the unboxed bool is the
        /// result.
        /// </summary>
        public bool IsObjectOrVisualChildUnderPoint(FrameworkElement fe, int screenX, int screenY)
        {
            if (fe.CheckAccess())
            {
                return _services.IsObjectOrVisualChildUnderPoint(fe, screenX, screenY);
            }
            else
                return (bool)WPFInvoker.SyncInvoke(fe.Dispatcher, WPFServices_Internal._dispatcherPriority, _isObjectOrVisualChildUnderPoint_Delegate, new object [] { fe, screenX, screenY });
        }

        /// <summary>
        /// Takes no object, so there is no Dispatcher to check and the call runs on the calling
        /// thread; the handles are returned to COM as a SAFEARRAY.
        /// </summary>
        [return:MarshalAs(UnmanagedType.SafeArray)]
        public IntPtr[] GetWindows()
        {
            return _services.GetWindows();
        }

        /// <summary>
        /// Follows the same pattern as the other queries, except the argument is already typed as
        /// UIElement in the signature instead of being cast from object.
        /// </summary>
        public bool IsTCNodeVisible(UIElement obj)
        {
            if (obj.CheckAccess())
            {
                return _services.IsTCNodeVisible(obj);
            }
            else
                return (bool)WPFInvoker.SyncInvoke(obj.Dispatcher, WPFServices_Internal._dispatcherPriority, _isTCNodeVisible_Delegate, new object[] { obj });
        }


    }
}
