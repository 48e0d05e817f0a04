/*
 * Reads the on-screen rectangle, visibility, enabled and focus state, name and text of UI
 * elements, and can set focus. The higher-level helpers read element properties only through the
 * accessor methods in the second half of the class. Each accessor is a trio: a Do method that
 * reads the property, a static delegate field pointing at it, and an internal wrapper. The wrapper
 * asks SyncAgent.NeedSyncInvoke about the object; if that returns true, it runs the delegate
 * through SyncAgent.SyncInvokeSmallTimeout and casts the boxed result back. Otherwise it calls the
 * Do method in place. Parent, index, naming pattern, focus lookup and hit tests are forwarded to
 * NativeUITreeAgent.
 */
using System;
using FensaRex.TestComplete.AgAgent.Core;
using FensaRex.TestComplete.AgAgent.Core.Reflection;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows;
using System.Windows.Media;
using System.Windows.Automation.Peers;
using System.Windows.Browser;
using System.Windows.Documents;

namespace FensaRex.TestComplete.AgAgent.UI
{
    internal class UIElementAgent 
    {
        static internal DependencyObject UIElement_GetParent(UIElement self)
        {
			return NativeUITreeAgent.NUIObject_GetParent(self);
        }

		/// <summary>
		/// Returned for elements that have no measurable position; Rect is a struct, so callers get
		/// a copy and cannot alter this shared value.
		/// </summary>
		static Rect emptyRect = new Rect(0, 0, 0, 0);

		/// <summary>
		/// Builds the rectangle (0, 0, ActualWidth, ActualHeight). It maps that into the top
		/// rendering component's space, applies that component's RenderTransform, adds any
		/// top-level popup offsets, then optionally scales by zoom. Example: a 100x20 element at
		/// (10,5) in a top-level popup with offsets (200,50), identity render transform and zoom
		/// 1.5 goes (10,5,100,20) to (210,55,100,20) to (315,82.5,150,30).
		/// </summary>
		static internal Rect UIElement_GetRectInApp(UIElement self, bool applyZoomFactor)
		{
			// Only FrameworkElements expose ActualWidth and ActualHeight, so anything else yields
			// the empty rectangle.
			if(self is FrameworkElement == false) 
				return emptyRect;

			// A Popup with no parent is the root of its own tree and has no top rendering
			// component above it, so only its offsets are reported, with zero size.
			if(self is Popup && FrameworkElement_Parent(self as Popup) == null) 
				return RootPopup_GetRectInApp(self as Popup, applyZoomFactor);

			UIElement topRenderingComponent = null;
			// The result kind decides the next step: NotFound ends with an empty rectangle, and
			// TopLevelPopup switches the reference visual to the popup's child.
			NativeUIAgent.FindTopRenderingComponentResult findRes = NativeUIAgent.FindTopRenderingComponent(self, out topRenderingComponent);
			if (findRes == NativeUIAgent.FindTopRenderingComponentResult.NotFound)
				return emptyRect;

            double dx = 0;
            double dy = 0;
            
            if (findRes == NativeUIAgent.FindTopRenderingComponentResult.TopLevelPopup) 
			{
				// The popup's child becomes the visual the bounds are measured against. The
				// popup's own offsets are kept in dx and dy and added after the transforms.
				Popup topPopup = topRenderingComponent as Popup;
                topRenderingComponent = Popup_Child(topPopup);

                dx = Popup_HorizontalOffset(topPopup);
                dy = Popup_VerticalOffset(topPopup);
			}

			FrameworkElement frameworkElement = (FrameworkElement)self;

			double right = FrameworkElement_ActualWidth(frameworkElement);
			double bottom = FrameworkElement_ActualHeight(frameworkElement);
			Rect res = new Rect(0, 0, right, bottom);

			// TransformBounds returns the axis-aligned box around the transformed rectangle, so
			// rotation or skew can make the result larger than the element's own size.
			GeneralTransform transform = UIElement_TransformToVisual(frameworkElement, topRenderingComponent);
			res = GeneralTransform_TransformBounds(transform, res);


			// The top component's RenderTransform is not part of the transform to that same
			// component, so it is applied as a separate step.
			Transform rootRenderTransform = UIElement_RenderTransform(topRenderingComponent);
			res = GeneralTransform_TransformBounds(rootRenderTransform, res);

            // Offsets are added after both transforms, so the top component's render transform
            // does not scale or rotate them; they are zero unless a top-level popup was found.
            res.X += dx;
            res.Y += dy;

            // Zoom multiplies position and size alike. For example, with zoom 2, a rectangle
            // (10,10,50,20) becomes (20,20,100,40).
            if (applyZoomFactor)
            {
                double z = ApplicationAgent.Application_Host_Content_ZoomFactor(Application.Current);
                res.X *= z; res.Y *= z; res.Width *= z; res.Height *= z;
            }

            return res;
		}

        /// <summary>
        /// Reports the popup's position from its offsets alone, with zero width and height, scaled
        /// by the host zoom factor when requested.
        /// </summary>
        private static Rect RootPopup_GetRectInApp(Popup self, bool applyZoomFactor)
        {
            if (applyZoomFactor)
            {
                double z = ApplicationAgent.Application_Host_Content_ZoomFactor(Application.Current);
                return new Rect(Popup_HorizontalOffset(self) * z, Popup_VerticalOffset(self) * z, 0, 0);
            }
            else
                return new Rect(Popup_HorizontalOffset(self), Popup_VerticalOffset(self), 0, 0);
        }

        private static double Min(double a, double b, double c, double d)
        {
            return Math.Min(Math.Min(a, b), Math.Min(c, d));
        }
        
        private static double Max(double a, double b, double c, double d)
        {
            return Math.Max(Math.Max(a, b), Math.Max(c, d));
        }
		
		
		
		
		/// <summary>
		/// Only Visibility.Visible counts as visible; ancestors' visibility is not checked here.
		/// </summary>
		static internal bool UIElement_GetVisible(UIElement self)
		{
			return UIElement_Visibility(self) == Visibility.Visible;
		}

		
		/// <summary>
		/// Elements that are not Controls have no IsEnabled to read and are always reported as
		/// enabled.
		/// </summary>
		static internal bool UIElement_GetEnabled(UIElement self)
        {
			return self is Control == false || Control_IsEnabled(self as Control);
		}





		/// <summary>
		/// Focus is matched by reference identity. No focused object, or a different one, gives
		/// false.
		/// </summary>
		static internal bool UIElement_GetFocused(UIElement self)
		{
			DependencyObject focusedNui = NativeUITreeAgent.GetFocusedNUIObject();
			if(focusedNui == null)
				return false;

			return Object.ReferenceEquals(focusedNui, self);
		}
        
		/// <summary>
		/// Non-Control elements are ignored, and the bool returned by Control_Focus is discarded,
		/// so a refused focus request is not reported.
		/// </summary>
		static internal void UIElement_SetFocused(UIElement self)
        {
            if (self is Control)
                Control_Focus(self as Control);
        }

        
        static internal int UIElement_GetNamingPattern(UIElement self, bool canUseName, bool allowSiblingsWithSameName)
        {
            return NativeUITreeAgent.NUIObject_GetNamingPattern(self, canUseName, allowSiblingsWithSameName);
        }
        
        
		/// <summary>
		/// Elements that are not FrameworkElements have no Name and give null.
		/// </summary>
		static internal string UIElement_GetName(UIElement self)
		{
		    if(self is FrameworkElement)
				return FrameworkElement_Name(self as FrameworkElement);

			return null;
		}

		/// <summary>
		/// Type checks run in order TextBlock, Glyphs, then ContentControl, and the first match
		/// wins. Any other element gives null.
		/// </summary>
		static internal string UIElement_GetFullText(UIElement self)
		{
            if (self is System.Windows.Controls.TextBlock)
            {
                    return TextBlock_Text(self as System.Windows.Controls.TextBlock);
            }
            else if(self is Glyphs)
            {
                return Glyphs_UnicodeString(self as Glyphs);
            }
            else if (self is ContentControl)
            {
                object content = ContentControl_Content(self as ContentControl);
                // Empty content means there is no text.
                if(content == null)
                    return null;

                string res = null;
                // When the content is not directly textual, the XML-text route is tried only when
                // no ContentTemplate is set. With a template, res stays null.
                if (!Object_TryGetDirectText(content, out res))
                {
                    DataTemplate contentTemplate = ContentControl_ContentTemplate(self as ContentControl);
                    if(contentTemplate == null)
                    {
                        Object_TryGetDirectXmlText(content, out res);
                    }
                }
                return res;
            }
		    return null;
		}

        /// <summary>
        /// Recognizes strings, TextBlocks and Glyphs, and recurses through a ContentPresenter's
        /// content. For example, a ContentPresenter holding a TextBlock with Text "OK" yields "OK"
        /// with true. A ContentPresenter with null content, or any other type, yields null and
        /// false.
        /// </summary>
        private static bool Object_TryGetDirectText(object self, out string value)
        {
            bool ok = false;
            value = null;

            if (self is string)
            {
                value = self as string;
                ok = true;
            }
            else if (self is System.Windows.Controls.TextBlock)
            {
                value = TextBlock_Text(self as System.Windows.Controls.TextBlock);
                ok = true;
            }
            else if (self is Glyphs)
            {
                value = Glyphs_UnicodeString(self as Glyphs);
                ok = true;
            }
            else if (self is ContentPresenter)
            {
                object content = ContentPresenter_Content(self as ContentPresenter);
                if (content != null) ok = Object_TryGetDirectText(content, out value);
                else ok = false;
            }
            return ok;
        }
        
        private static bool Object_TryGetDirectXmlText(object self, out string result)
        {
            result = null;
            return false;
        }

        /// <summary>
        /// Returns null or empty text unchanged; longer text is cut to textSize characters. For
        /// example, a 100-character label returns its first 64 characters.
        /// </summary>
        static internal string UIElement_GetText(UIElement self)
        {
            string value = UIElement_GetFullText(self);
            if (String.IsNullOrEmpty(value)) return value;
            return value.Length > textSize ? value.Substring(0, textSize) : value;
        }
        /// <summary>
        /// Maximum length of the short text returned by UIElement_GetText; UIElement_GetFullText is
        /// not limited.
        /// </summary>
        internal const int textSize = 64;
        
        
        
        static internal int UIElement_GetIndex(UIElement self)
        {
			return NativeUITreeAgent.NUIObject_GetIndex(self);
        }
        

        

        /// <summary>
        /// The coordinates are application coordinates, the same space as the unzoomed result of
        /// UIElement_GetRectInApp.
        /// </summary>
        static internal bool UIElement_HitTestInApp(UIElement self, int leftInApp, int topInApp)
        {
			return NativeUITreeAgent.NUIObject_HitTestInApp(self, leftInApp, topInApp);
        }

        

        /// <summary>
        /// CreatePeerForElement returns the element's existing automation peer if it has one and
        /// creates one otherwise.
        /// </summary>
        static internal AutomationPeer UIElement_GetOrCreateAutomationPeer(UIElement self)
        {
            return FrameworkElementAutomationPeer.CreatePeerForElement(self);
        }



		private static GeneralTransform DoUIElement_TransformToVisual(UIElement self, UIElement visual)
		{
			return self.TransformToVisual(visual);
		}
		
		private delegate GeneralTransform DelegateUIElement_TransformToVisual(UIElement self, UIElement visual);
		/// <summary>
		/// Held in a static field, so each marshalled call reuses one delegate instance instead of
		/// allocating a new one per call.
		/// </summary>
		private static DelegateUIElement_TransformToVisual doUIElement_TransformToVisual = DoUIElement_TransformToVisual;
		/// <summary>
		/// Both elements are passed as delegate arguments when marshalled, so the whole
		/// TransformToVisual call runs wherever SyncAgent dispatches it.
		/// </summary>
		static internal GeneralTransform UIElement_TransformToVisual(UIElement self, UIElement visual)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (GeneralTransform) SyncAgent.SyncInvokeSmallTimeout(self, doUIElement_TransformToVisual, self, visual) :
			       DoUIElement_TransformToVisual(self, visual);
		}

		private static Transform DoUIElement_RenderTransform(UIElement self)
		{
			return self.RenderTransform;
		}
		
		private delegate Transform DelegateUIElement_RenderTransform(UIElement self);
		private static DelegateUIElement_RenderTransform doUIElement_RenderTransform = DoUIElement_RenderTransform;
		/// <summary>
		/// Used by UIElement_GetRectInApp for the top rendering component's own transform.
		/// </summary>
		static internal Transform UIElement_RenderTransform(UIElement self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (Transform) SyncAgent.SyncInvokeSmallTimeout(self, doUIElement_RenderTransform, self) :
			       DoUIElement_RenderTransform(self);
		}

		private static Visibility DoUIElement_Visibility(UIElement self)
		{
			return self.Visibility;
		}
		
		private delegate Visibility DelegateUIElement_Visibility(UIElement self);
		private static DelegateUIElement_Visibility doUIElement_Visibility = DoUIElement_Visibility;
		/// <summary>
		/// The marshalled path returns a boxed Visibility, which is unboxed by the cast.
		/// </summary>
		static internal Visibility UIElement_Visibility(UIElement self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (Visibility) SyncAgent.SyncInvokeSmallTimeout(self, doUIElement_Visibility, self) :
			       DoUIElement_Visibility(self);
		}
		
		private static double DoFrameworkElement_ActualWidth(FrameworkElement self)
		{
			return self.ActualWidth;
		}
		
		private delegate double DelegateFrameworkElement_ActualWidth(FrameworkElement self);
		private static DelegateFrameworkElement_ActualWidth doFrameworkElement_ActualWidth = DoFrameworkElement_ActualWidth;
		/// <summary>
		/// Layout size read by UIElement_GetRectInApp for the untransformed rectangle.
		/// </summary>
		static internal double FrameworkElement_ActualWidth(FrameworkElement self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (double) SyncAgent.SyncInvokeSmallTimeout(self, doFrameworkElement_ActualWidth, self) :
			       DoFrameworkElement_ActualWidth(self);
		}

		private static double DoFrameworkElement_ActualHeight(FrameworkElement self)
		{
			return self.ActualHeight;
		}
		
		private delegate double DelegateFrameworkElement_ActualHeight(FrameworkElement self);
		private static DelegateFrameworkElement_ActualHeight doFrameworkElement_ActualHeight = DoFrameworkElement_ActualHeight;
		static internal double FrameworkElement_ActualHeight(FrameworkElement self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (double) SyncAgent.SyncInvokeSmallTimeout(self, doFrameworkElement_ActualHeight, self) :
			       DoFrameworkElement_ActualHeight(self);
		}

		private static string DoFrameworkElement_Name(FrameworkElement self)
		{
			return self.Name;
		}
		
		private delegate string DelegateFrameworkElement_Name(FrameworkElement self);
		private static DelegateFrameworkElement_Name doFrameworkElement_Name = DoFrameworkElement_Name;
		/// <summary>
		/// Routing is decided per element, so one element may be read directly while another goes
		/// through SyncAgent.
		/// </summary>
		static internal string FrameworkElement_Name(FrameworkElement self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (string) SyncAgent.SyncInvokeSmallTimeout(self, doFrameworkElement_Name, self) :
			       DoFrameworkElement_Name(self);
		}

		private static DependencyObject DoFrameworkElement_Parent(FrameworkElement self)
		{
			return self.Parent;
		}
		
		private delegate DependencyObject DelegateFrameworkElement_Parent(FrameworkElement self);
		private static DelegateFrameworkElement_Parent doFrameworkElement_Parent = DoFrameworkElement_Parent;
		/// <summary>
		/// Used to detect root popups: a null parent sends a Popup to RootPopup_GetRectInApp.
		/// </summary>
		static internal DependencyObject FrameworkElement_Parent(FrameworkElement self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (DependencyObject) SyncAgent.SyncInvokeSmallTimeout(self, doFrameworkElement_Parent, self) :
			       DoFrameworkElement_Parent(self);
		}

		private static UIElement DoPopup_Child(Popup self)
		{
			return self.Child;
		}
		
		private delegate UIElement DelegatePopup_Child(Popup self);
		private static DelegatePopup_Child doPopup_Child = DoPopup_Child;
		/// <summary>
		/// Gives the visual that UIElement_GetRectInApp measures against when the top rendering
		/// component is a top-level popup.
		/// </summary>
		static internal UIElement Popup_Child(Popup self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (UIElement) SyncAgent.SyncInvokeSmallTimeout(self, doPopup_Child, self) :
			       DoPopup_Child(self);
		}

		private static double DoPopup_HorizontalOffset(Popup self)
		{
			return self.HorizontalOffset;
		}
		
		private delegate double DelegatePopup_HorizontalOffset(Popup self);
		private static DelegatePopup_HorizontalOffset doPopup_HorizontalOffset = DoPopup_HorizontalOffset;
		/// <summary>
		/// Read both for root popups and for a top-level popup above an element; the vertical
		/// offset below follows the same path.
		/// </summary>
		static internal double Popup_HorizontalOffset(Popup self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (double) SyncAgent.SyncInvokeSmallTimeout(self, doPopup_HorizontalOffset, self) :
			       DoPopup_HorizontalOffset(self);
		}

		private static double DoPopup_VerticalOffset(Popup self)
		{
			return self.VerticalOffset;
		}
		
		private delegate double DelegatePopup_VerticalOffset(Popup self);
		private static DelegatePopup_VerticalOffset doPopup_VerticalOffset = DoPopup_VerticalOffset;
		static internal double Popup_VerticalOffset(Popup self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (double) SyncAgent.SyncInvokeSmallTimeout(self, doPopup_VerticalOffset, self) :
			       DoPopup_VerticalOffset(self);
		}

		private static bool DoControl_IsEnabled(Control self)
		{
			return self.IsEnabled;
		}
		
		private delegate bool DelegateControl_IsEnabled(Control self);
		private static DelegateControl_IsEnabled doControl_IsEnabled = DoControl_IsEnabled;
		static internal bool Control_IsEnabled(Control self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (bool) SyncAgent.SyncInvokeSmallTimeout(self, doControl_IsEnabled, self) :
			       DoControl_IsEnabled(self);
		}

		private static bool DoControl_Focus(Control self)
		{
			return self.Focus();
		}
		
		private delegate bool DelegateControl_Focus(Control self);
		private static DelegateControl_Focus doControl_Focus = DoControl_Focus;
		/// <summary>
		/// Runs Focus itself through the same routing as the property reads, not only a read, and
		/// returns whether focus was accepted.
		/// </summary>
		static internal bool Control_Focus(Control self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (bool) SyncAgent.SyncInvokeSmallTimeout(self, doControl_Focus, self) :
			       DoControl_Focus(self);
		}

		private static object DoContentControl_Content(ContentControl self)
		{
			return self.Content;
		}
		
		private delegate object DelegateContentControl_Content(ContentControl self);
		private static DelegateContentControl_Content doContentControl_Content = DoContentControl_Content;
		/// <summary>
		/// No cast is needed on the marshalled path because the content is already typed as object;
		/// ContentPresenter_Content below works the same way.
		/// </summary>
		static internal object ContentControl_Content(ContentControl self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       SyncAgent.SyncInvokeSmallTimeout(self, doContentControl_Content, self) :
			       DoContentControl_Content(self);
		}

		private static DataTemplate DoContentControl_ContentTemplate(ContentControl self)
		{
			return self.ContentTemplate;
		}
		
		private delegate DataTemplate DelegateContentControl_ContentTemplate(ContentControl self);
		private static DelegateContentControl_ContentTemplate doContentControl_ContentTemplate = DoContentControl_ContentTemplate;
		/// <summary>
		/// A non-null template tells UIElement_GetFullText to skip the XML-text route.
		/// </summary>
		static internal DataTemplate ContentControl_ContentTemplate(ContentControl self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (DataTemplate) SyncAgent.SyncInvokeSmallTimeout(self, doContentControl_ContentTemplate, self) :
			       DoContentControl_ContentTemplate(self);
		}

		private static object DoContentPresenter_Content(ContentPresenter self)
		{
			return self.Content;
		}
		
		private delegate object DelegateContentPresenter_Content(ContentPresenter self);
		private static DelegateContentPresenter_Content doContentPresenter_Content = DoContentPresenter_Content;
		static internal object ContentPresenter_Content(ContentPresenter self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       SyncAgent.SyncInvokeSmallTimeout(self, doContentPresenter_Content, self) :
			       DoContentPresenter_Content(self);
		}

		private static string DoTextBlock_Text(TextBlock self)
		{
			return self.Text;
		}
		
		private delegate string DelegateTextBlock_Text(TextBlock self);
		private static DelegateTextBlock_Text doTextBlock_Text = DoTextBlock_Text;
		/// <summary>
		/// Shared by UIElement_GetFullText and Object_TryGetDirectText, so a TextBlock gives the
		/// same text whether it is the element itself or nested content.
		/// </summary>
		static internal string TextBlock_Text(TextBlock self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (string) SyncAgent.SyncInvokeSmallTimeout(self, doTextBlock_Text, self) :
			       DoTextBlock_Text(self);
		}

		private static string DoGlyphs_UnicodeString(Glyphs self)
		{
			return self.UnicodeString;
		}
		
		private delegate string DelegateGlyphs_UnicodeString(Glyphs self);
		private static DelegateGlyphs_UnicodeString doGlyphs_UnicodeString = DoGlyphs_UnicodeString;
		/// <summary>
		/// Glyphs text comes from UnicodeString, the glyph run's character string.
		/// </summary>
		static internal string Glyphs_UnicodeString(Glyphs self)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (string) SyncAgent.SyncInvokeSmallTimeout(self, doGlyphs_UnicodeString, self) :
			       DoGlyphs_UnicodeString(self);
		}

		private static Point DoGeneralTransform_Transform(GeneralTransform self, Point point)
		{
			return self.Transform(point);
		}
		
		private delegate Point DelegateGeneralTransform_Transform(GeneralTransform self, Point point);
		private static DelegateGeneralTransform_Transform doGeneralTransform_Transform = DoGeneralTransform_Transform;
		/// <summary>
		/// The routing check is made on the transform object, not on a UI element. The Point is
		/// passed as an extra argument and cast back after marshalling.
		/// </summary>
		static internal Point GeneralTransform_Transform(GeneralTransform self, Point point)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (Point) SyncAgent.SyncInvokeSmallTimeout(self, doGeneralTransform_Transform, self, point) :
			       DoGeneralTransform_Transform(self, point);
		}

		private static Rect DoGeneralTransform_TransformBounds(GeneralTransform self, Rect rect)
		{
			return self.TransformBounds(rect);
		}
		
		private delegate Rect DelegateGeneralTransform_TransformBounds(GeneralTransform self, Rect rect);
		private static DelegateGeneralTransform_TransformBounds doGeneralTransform_TransformBounds = DoGeneralTransform_TransformBounds;
		/// <summary>
		/// Called twice by UIElement_GetRectInApp, first with the element-to-top transform and then
		/// with the top component's RenderTransform.
		/// </summary>
		static internal Rect GeneralTransform_TransformBounds(GeneralTransform self, Rect rect)
		{
			return SyncAgent.NeedSyncInvoke(self) ? 
			       (Rect) SyncAgent.SyncInvokeSmallTimeout(self, doGeneralTransform_TransformBounds, self, rect) :
			       DoGeneralTransform_TransformBounds(self, rect);
		}
		
    }
}
