/*
 * Reads Application properties from any thread. Each internal method asks SyncAgent whether the
 * caller lacks access to the dispatcher. If it does, the method marshals the matching Do method
 * through a cached delegate with the short timeout. Otherwise it calls that method directly.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Interop;

namespace FensaRex.TestComplete.AgAgent.Core
{
	class ApplicationAgent
	{
		/// <summary>
		/// The delegate is created once and kept static, so every marshalled call reuses the same
		/// instance.
		/// </summary>
		private static DelegateApplication_RootVisual doApplication_RootVisual = new DelegateApplication_RootVisual( DoApplication_RootVisual );
		private delegate UIElement DelegateApplication_RootVisual( Application self );

		private static UIElement DoApplication_RootVisual( Application self )
		{
			return self.RootVisual;
		}

		internal static UIElement Application_RootVisual( Application self )
		{
			Boolean sync = SyncAgent.NeedSyncInvoke( self );
			if( !sync ) return DoApplication_RootVisual( self );
			// SyncInvokeSmallTimeout gives null on timeout, so the result here is null in that
			// case.
			return ( UIElement )SyncAgent.SyncInvokeSmallTimeout( self, doApplication_RootVisual, new object[] { self } );
		}
		private static DelegateApplication_Host_Content_ZoomFactor doApplication_Host_Content_ZoomFactor = new DelegateApplication_Host_Content_ZoomFactor( DoApplication_Host_Content_ZoomFactor );
		private delegate Double DelegateApplication_Host_Content_ZoomFactor( Application self );

		private static double DoApplication_Host_Content_ZoomFactor( Application self )
		{
			// Falls back to 1.0, meaning no zoom, when Host or Content is null.
			double retval = 1.0;
			SilverlightHost host = self.Host;
			if( host == null )
				return retval;
			Content content = host.Content;
			if( content == null )
				return retval;
			return content.ZoomFactor;
		}

		internal static double Application_Host_Content_ZoomFactor( Application self )
		{
			Boolean sync = SyncAgent.NeedSyncInvoke( self );
			if( !sync )
				return DoApplication_Host_Content_ZoomFactor( self );
			return ( Double )SyncAgent.SyncInvokeSmallTimeout( self, doApplication_Host_Content_ZoomFactor, new object[] { self } );
		}

	}
}
