/*
 * Wraps arbitrary objects for browser script. Wrap sends UI elements, types, arrays, members and
 * assemblies to a specialised wrapper and uses a plain wrapper for anything else. Cookies give
 * script a stable string identity for each live object: a static list of weak references maps each
 * object to a number. Entries whose object was collected are reused for new objects.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Reflection;
using FensaRex.TestComplete.AgAgent.UI;
using FensaRex.TestComplete.AgAgent.Core.Reflection;

namespace FensaRex.TestComplete.AgAgent.Core
{
	[ScriptableType]
	public class ObjectWrapper
	{
		object wrapped;

		protected ObjectWrapper( object toWrap )
		{
			wrapped = toWrap;
		}

		internal static ObjectWrapper Wrap( object toWrap )
		{
			if( toWrap == null ) return null;

			// The first matching test wins, so the order of these checks decides which wrapper an
			// object gets.
			if( toWrap is UIElement )
				return UIElementWrapper.Wrap( toWrap as UIElement );
			if( toWrap is Type )
				return TypeWrapper.Wrap( toWrap as Type );
			if( toWrap is Array )
				return ArrayWrapper.Wrap( toWrap as Array );
			if( toWrap is MemberInfo )
				return MemberInfoWrapper.Wrap( toWrap as MemberInfo );
			if( toWrap is Assembly )
				return AssemblyWrapper.Wrap( toWrap as Assembly );

			return new ObjectWrapper( toWrap );
		}

		internal static object Unwrap( ObjectWrapper toUnwrap )
		{
			if( toUnwrap == null ) return null;
			return toUnwrap.Unwrap();
		}

		protected internal object Unwrap()
		{
			return wrapped;
		}

        static long           newCookie = 0;
        static List<LiveObject> liveObjects = new List<LiveObject>();

		class LiveObject
		{
			public WeakReference weakRef;
			public long cookie;
		};

		/// <summary>
		/// Looks for an entry whose target is obj by reference. Along the way it clears dead
		/// entries and remembers the first free one, which is reused before the list grows. A newly
		/// seen object always gets a fresh number from newCookie, so a number is not handed to a
		/// different object.
		/// </summary>
		static string GetCookie( object obj )
		{
			LiveObject empty = null;
			foreach( LiveObject live in liveObjects )
			{
				if( live.weakRef == null )
				{
					if( empty == null )
						empty = live;
					continue;
				}
				object alive = live.weakRef.Target;
				if( alive == null )
				{
					live.weakRef = null;
					live.cookie = -1;
					if( empty == null )
						empty = live;
					continue;
				}
				if( Object.ReferenceEquals( alive, obj ) )
					return live.cookie.ToString();
			}

			if( empty == null )
			{
				empty = new LiveObject();
				liveObjects.Add( empty );
			}
			empty.weakRef = new WeakReference( obj );
			empty.cookie = newCookie++;

			return empty.cookie.ToString();
		}

		public string GetCookie()
		{
			return GetCookie( Unwrap() );
		}

		public TypeWrapper GetObjectType()
		{
			return TypeWrapper.Wrap( wrapped.GetType() );
		}

		public bool ReferenceEquals( ObjectWrapper ow )
		{
			if( ow == null ) return false;
			return Object.ReferenceEquals( this.wrapped, Unwrap( ow ) );
		}
	}

}
