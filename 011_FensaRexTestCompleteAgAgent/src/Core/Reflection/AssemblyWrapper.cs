/*
 * Exposes an assembly's full name and its types to script. GetTypes returns the types as an
 * ArrayWrapper, and Wrap maps null to null.
 */
using System.Windows;
using System.Windows.Browser;
using System.Reflection;

namespace FensaRex.TestComplete.AgAgent.Core.Reflection
{
	[ScriptableType]
	public class AssemblyWrapper : ObjectWrapper
	{
		AssemblyWrapper( Assembly toWrap )
			: base( toWrap )
		{
		}

		internal static AssemblyWrapper Wrap( Assembly toWrap )
		{
			if( toWrap == null ) return null;
			return new AssemblyWrapper( toWrap );
		}

		public string GetFullName()
		{
			return ( Unwrap() as Assembly ).FullName;
		}

		public ArrayWrapper GetTypes()
		{
			return ArrayWrapper.Wrap( ( Unwrap() as Assembly ).GetTypes() );
		}

	}
}
