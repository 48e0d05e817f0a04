/*
 * Bit-level helpers for passing 64-bit and unsigned values as 32-bit halves, and for formatting
 * GUIDs with braces.
 */
using System;
using System.Text;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace FensaRex.TestComplete.AgAgent.Core
{
	class InteropAgent
	{
		internal static uint GetUInt32FromInt32( int value )
		{
			// Reinterprets the bits rather than converting, e.g. -1 gives 4294967295 instead of
			// throwing.
			return BitConverter.ToUInt32( BitConverter.GetBytes( value ), 0 );
		}
		internal static long Int64FromComponents( uint lo, int hi )
		{
			// lo is a uint, so it is zero-extended before the OR; e.g. hi=1, lo=2 gives
			// 4294967298.
			long retval = ( ( long )hi << 32 ) | lo;
			return retval;
		}
		internal static ulong UInt64FromComponents( uint lo, uint hi )
		{
			UInt64 retval = hi;
			retval = ( retval << 32 ) + lo;
			return retval;
		}
		internal static uint Int64Lo( long value )
		{
			return Convert.ToUInt32( value & UInt32.MaxValue ); // trunc
		}
		internal static int Int64Hi( long value )
		{
			// The arithmetic shift keeps the sign, so the result always fits an int; e.g. -1 gives
			// a high half of -1.
			return Convert.ToInt32( value >> 32 ); // trunc
		}
		internal static uint UInt64Lo( ulong value )
		{
			return Convert.ToUInt32( value & UInt32.MaxValue ); // trunc
		}
		internal static uint UInt64Hi( ulong value )
		{
			return Convert.ToUInt32( value >> 32 ); // trunc
		}
		internal static string GuidToString( Guid guid )
		{
			string guidString = guid.ToString();

			// Silverlight doesn't guarantee {} formatting, but we need them.
			if( guidString[0] != '{' )
				guidString = "{" + guidString + "}";

			return guidString;
		}
	}

}
