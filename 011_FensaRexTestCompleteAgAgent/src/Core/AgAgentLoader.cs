/*
 * Constructing the control registers one shared AgAgent with the browser page as a scriptable
 * object, so page script can reach it under a name built from the format and version.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Runtime.CompilerServices;

namespace FensaRex.TestComplete.AgAgent.Core
{
	[ScriptableType]
	public class AgAgentLoader : Control
	{
		const int version = 8;
		static object sync = new object();

		const string agAgentScriptName = "tcAgAgent{0}";

		static AgAgent agent = null;

		public AgAgentLoader()
		{
			LoadAgent();
		}

		private static void LoadAgent()
		{
			// This agent MUST be global or alive until the browser is alive
			lock( sync )
			{
				if( agent == null )
				{
					agent = new AgAgent();
					// Runs once per process because agent stays set afterwards; String.Format
					// gives the name tcAgAgent8.
					HtmlPage.RegisterScriptableObject( String.Format( agAgentScriptName, version ), agent );
				}
			}
		}
	}
}
