using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Browser;

namespace FensaRex.TestComplete.AgAgent.Core
{
	/// <summary>
	/// Script steps through the enumerator one call at a time.
	/// </summary>
	[ScriptableType]
	public class EnumeratorWrapper : ObjectWrapper
	{
		EnumeratorWrapper( IEnumerator toWrap )
			: base( toWrap )
		{
		}

		internal static EnumeratorWrapper Wrap( IEnumerator toWrap )
		{
			if( toWrap == null ) return null;
			return new EnumeratorWrapper( toWrap );
		}

		public ObjectWrapper GetCurrent()
		{
			return ObjectWrapper.Wrap( ( Unwrap() as IEnumerator ).Current );
		}

		public bool MoveNext()
		{
			return ( Unwrap() as IEnumerator ).MoveNext();
		}

		public void Reset()
		{
			( Unwrap() as IEnumerator ).Reset();
		}

		// This function performs MoveNext() and then GetCurrent()
		// not guaranteeing that it will be a single call to the underlying light enumerator,
		// because MoveNext() and GetCurrent of light enumerator may be called by different
		// threads. This function is just a syntax sugar method.
		public ObjectWrapper MoveNextQuick()
		{
			if( !MoveNext() ) return null;
			return GetCurrent();
		}

	}
}
