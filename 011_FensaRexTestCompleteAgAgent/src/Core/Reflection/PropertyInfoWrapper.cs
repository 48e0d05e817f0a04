/*
 * Describes a property to script: its getter and setter, including non-public ones, and a
 * read/write bit mask. Modifiers are taken from the getter when the property can be read, and from
 * the setter otherwise.
 */
using System.Windows;
using System.Windows.Browser;
using System.Reflection;

namespace FensaRex.TestComplete.AgAgent.Core.Reflection
{
	[ScriptableType]
	public class PropertyInfoWrapper : MemberInfoWrapper
	{
		const int cAgPropertyInfo_AccessCanRead = 0x01;
		const int cAgPropertyInfo_AccessCanWrite = 0x02;

		PropertyInfoWrapper( PropertyInfo toWrap )
			: base( toWrap )
		{
		}

		internal static PropertyInfoWrapper Wrap( PropertyInfo toWrap )
		{
			if( toWrap == null ) return null;
			return new PropertyInfoWrapper( toWrap );
		}

        protected override int DoGetModifiers()
		{
			PropertyInfo pi = Unwrap() as PropertyInfo;
			bool canRead = pi.CanRead;
			bool canWrite = pi.CanWrite;
			MethodInfo mi = null;
			if( canRead )
				mi = pi.GetGetMethod( true );
			else if( canWrite )
				mi = pi.GetSetMethod( true );
			return GetMemberModifiers( mi.IsPrivate, mi.IsPublic, mi.IsStatic );
		}

		public MethodInfoWrapper GetGetMethod()
		{
			// Passing true includes non-public accessors; a missing accessor yields null from
			// Wrap.
			return MethodInfoWrapper.Wrap( ( Unwrap() as PropertyInfo ).GetGetMethod( true ) );
		}

		public MethodInfoWrapper GetSetMethod()
		{
			return MethodInfoWrapper.Wrap( ( Unwrap() as PropertyInfo ).GetSetMethod( true ) );
		}

		public int GetReadWriteAccess()
		{
			PropertyInfo pi = Unwrap() as PropertyInfo;
			bool canRead = pi.CanRead;
			bool canWrite = pi.CanWrite;
			// Bit 0x01 marks readable and 0x02 writable, so a read-write property gives 3 and a
			// write-only one gives 2.
			int retval = 0;
			if( canRead )
				retval |= cAgPropertyInfo_AccessCanRead;
			if( canWrite )
				retval |= cAgPropertyInfo_AccessCanWrite;
			return retval;
		}

	}
}
