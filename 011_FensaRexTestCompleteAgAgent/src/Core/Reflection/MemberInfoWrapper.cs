/*
 * Wraps reflection members for script. Wrap routes each member to the property, field or method
 * wrapper by runtime type and returns null for other members such as events. Each subclass reports
 * access and static-ness as a bit mask built by GetMemberModifiers. MethodBaseWrapper also offers
 * parameter types and a comparer that orders methods by signature.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Browser;
using System.Reflection;

namespace FensaRex.TestComplete.AgAgent.Core.Reflection
{
	[ScriptableType]
	public abstract class MemberInfoWrapper : ObjectWrapper
	{
		const int cAgMemberInfo_ModifierStatic = 0x01;
		const int cAgMemberInfo_ModifierProtected = 0x02;
		const int cAgMemberInfo_ModifierPrivate = 0x04;

		protected MemberInfoWrapper( MemberInfo toWrap )
			: base( toWrap )
		{

		}

		internal static MemberInfoWrapper Wrap( MemberInfo toWrap )
		{
			if( toWrap == null ) return null;

			if( toWrap is PropertyInfo )
				return PropertyInfoWrapper.Wrap( toWrap as PropertyInfo );
			if( toWrap is FieldInfo )
				return FieldInfoWrapper.Wrap( toWrap as FieldInfo );
			if( toWrap is MethodBase )
				return MethodBaseWrapper.Wrap( toWrap as MethodBase );

			return null;
		}

        protected abstract int DoGetModifiers();

		/// <summary>
		/// Public members get only the static bit. Non-public ones get the private bit or, failing
		/// that, the protected bit, so internal members count as protected. E.g. a private static
		/// method gives 0x01|0x04 = 5.
		/// </summary>
		protected static int GetMemberModifiers( bool isPrivate, bool isPublic, bool isStatic )
		{
			int retval = isStatic ? cAgMemberInfo_ModifierStatic : 0;
			if( !isPublic )
			{
				if( isPrivate )
					retval |= cAgMemberInfo_ModifierPrivate;
				else
					retval |= cAgMemberInfo_ModifierProtected;
			}
			return retval;
		}

		public string GetName()
		{
			return ( Unwrap() as MemberInfo ).Name;
		}

		public int GetModifiers()
		{
			return DoGetModifiers();
		}
	}

	[ScriptableType]
	public abstract class MethodBaseWrapper : MemberInfoWrapper
	{
		private class MethodBaseComparer : System.Collections.IComparer
		{
			/// <summary>
			/// Orders by parameter count first, then by each parameter type's full name in turn.
			/// Null full names, as for generic parameters, count as empty. Method names are not
			/// compared, so two methods with the same parameter types compare equal.
			/// </summary>
			public int Compare( object x, object y )
			{
				MethodBase m = x as MethodBase;
				MethodBase n = y as MethodBase;

				ParameterInfo[] mPI = m.GetParameters();
				ParameterInfo[] nPI = n.GetParameters();

				int length = mPI.Length;
				int retval = length.CompareTo( nPI.Length );
				if( retval != 0 ) return retval;

				for( int i = 0; i < length; i++ )
				{
					string mPN = mPI[i].ParameterType.FullName;
					if( mPN == null ) mPN = "";
					string nPN = nPI[i].ParameterType.FullName;
					if( nPN == null ) nPN = "";

					retval = mPN.CompareTo( nPN );
					if( retval != 0 ) break;
				}

				return retval;
			}
		}

		private static System.Collections.IComparer comparer = new MethodBaseComparer();

		protected MethodBaseWrapper( MethodBase toWrap )
			: base( toWrap )
		{

		}

		internal static MethodBaseWrapper Wrap( MethodBase toWrap )
		{
			if( toWrap == null ) return null;

			if( toWrap is MethodInfo )
				return MethodInfoWrapper.Wrap( toWrap as MethodInfo );
			if( toWrap is ConstructorInfo )
				return ConstructorInfoWrapper.Wrap( toWrap as ConstructorInfo );

			return null;
		}

        protected override int DoGetModifiers()
		{
			MethodBase mi = Unwrap() as MethodBase;
			return GetMemberModifiers( mi.IsPrivate, mi.IsPublic, mi.IsStatic );
		}

		public ArrayWrapper GetParamTypes()
		{
			ParameterInfo[] paramInfos = ( Unwrap() as MethodBase ).GetParameters();

			int count = paramInfos.Length;
			// Copies only the parameter types, in declared order; a parameterless method gives an
			// empty array wrapper, not null.
			Type[] types = new Type[ count ];
			for( int i = 0; i < count; i++ )
				types[i] = paramInfos[i].ParameterType;

			return ArrayWrapper.Wrap( types );
		}

		internal static System.Collections.IComparer Comparer
		{
			get { return comparer; }
		}
	}
}
