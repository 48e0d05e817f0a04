/*
 * Gives the agent access to UI Automation peers and pattern providers. PeerFromProvider goes
 * through a private peer subclass built around a new Popup, which is used only to reach the
 * protected PeerFromProvider method. Pattern providers whose pattern UIAFakeProvider supports are
 * returned wrapped in it.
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
	class UIAutomationAgent
	{
		private class FakeAutomationPeer : FrameworkElementAutomationPeer
		{
			internal FakeAutomationPeer()
				: base( new Popup() )
			{
			}

			internal AutomationPeer GetPeerFromProvider( IRawElementProviderSimple provider )
			{
				return PeerFromProvider( provider );
			}
		}
		private static FakeAutomationPeer fakeAutomationPeer = new FakeAutomationPeer();

		static internal AutomationPeer PeerFromProvider( IRawElementProviderSimple provider )
		{
			return fakeAutomationPeer.GetPeerFromProvider( provider );
		}

		static internal object AutomationPeer_GetPattern( AutomationPeer self, string pattern )
		{
			// Matches the name to a PatternInterface member ignoring case, e.g. "invoke" gives
			// Invoke; an unknown name makes Enum.Parse throw.
			PatternInterface patternID =
				( PatternInterface )Enum.Parse( typeof( PatternInterface ), pattern, true );

			object provider = self.GetPattern( patternID );
			if( provider == null )
				return null;

			if( UIAFakeProvider.Supports( patternID ) )
				return new UIAFakeProvider( provider );

			return provider;
		}

		static internal object SafeProviderFromProvider( object provider )
		{
			return new UIAFakeProvider( provider );
		}
	}
}
