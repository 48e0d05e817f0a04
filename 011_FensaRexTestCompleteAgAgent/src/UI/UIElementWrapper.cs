/*
 * Exposes a UI element to browser script. Each method unwraps the element, forwards to
 * UIElementAgent and wraps any object result again through ObjectWrapper.Wrap, so script only ever
 * holds wrappers. Position and size each come from a separate call for the rectangle in
 * application coordinates, so the four values may be taken at different moments.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using FensaRex.TestComplete.AgAgent.Core;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Automation;

namespace FensaRex.TestComplete.AgAgent.UI
{
	[ScriptableType]
	public class UIElementWrapper : ObjectWrapper
	{
		UIElementWrapper( UIElement toWrap ) : base( toWrap ) {}

		internal static UIElementWrapper Wrap( UIElement toWrap )
		{
			if( toWrap == null ) return null;
			return new UIElementWrapper( toWrap );
		}

		public ObjectWrapper GetParent()
		{
			// The parent may be any object, so ObjectWrapper.Wrap picks the wrapper type and
			// returns null when there is no parent.
			return ObjectWrapper.Wrap( UIElementAgent.UIElement_GetParent( Unwrap() as UIElement ) );
		}

		public int GetLeftInApp()
		{
			// Convert.ToInt32 rounds to nearest with halves to even, e.g. 10.5 gives 10 and 11.5
			// gives 12. The true argument is passed unchanged to UIElementAgent.
			return Convert.ToInt32( UIElementAgent.UIElement_GetRectInApp( Unwrap() as UIElement, true ).Left );
		}

		public int GetTopInApp()
		{
			return Convert.ToInt32( UIElementAgent.UIElement_GetRectInApp( Unwrap() as UIElement, true ).Top );
		}

		public int GetWidth()
		{
			return Convert.ToInt32( UIElementAgent.UIElement_GetRectInApp( Unwrap() as UIElement, true ).Width );
		}

		public int GetHeight()
		{
			return Convert.ToInt32( UIElementAgent.UIElement_GetRectInApp( Unwrap() as UIElement, true ).Height );
		}

		public bool GetVisible()
		{
			return UIElementAgent.UIElement_GetVisible( Unwrap() as UIElement );
		}

		public bool GetEnabled()
		{
			return UIElementAgent.UIElement_GetEnabled( Unwrap() as UIElement );
		}

		public bool GetFocused()
		{
			return UIElementAgent.UIElement_GetFocused( Unwrap() as UIElement );
		}

		public void SetFocused()
		{
			UIElementAgent.UIElement_SetFocused( Unwrap() as UIElement );
		}

		public int GetNamingPattern( bool canUseName, bool allowSiblingsWithSameName )
		{
			return UIElementAgent.UIElement_GetNamingPattern( Unwrap() as UIElement, canUseName, allowSiblingsWithSameName );
		}

		public string GetName()
		{
			return UIElementAgent.UIElement_GetName( Unwrap() as UIElement );
		}

		public string GetFullText()
		{
			return UIElementAgent.UIElement_GetFullText( Unwrap() as UIElement );
		}

		public string GetText()
		{
			return UIElementAgent.UIElement_GetText( Unwrap() as UIElement );
		}

		public int GetIndex()
		{
			return UIElementAgent.UIElement_GetIndex( Unwrap() as UIElement );
		}

		public bool HitTestInApp( int leftInApp, int topInApp )
		{
			return UIElementAgent.UIElement_HitTestInApp( Unwrap() as UIElement, leftInApp, topInApp );
		}

		public ObjectWrapper GetOrCreateAutomationPeer()
		{
			// The peer is wrapped as a plain ObjectWrapper, since an AutomationPeer matches none
			// of Wrap's special cases.
			return ObjectWrapper.Wrap( UIElementAgent.UIElement_GetOrCreateAutomationPeer( Unwrap() as UIElement ) );
		}
	}
}
