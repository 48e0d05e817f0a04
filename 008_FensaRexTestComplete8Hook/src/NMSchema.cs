using System;
using System.Runtime.InteropServices;

namespace FensaRex.TestComplete8.Hook
{
	/// <summary>
	/// Declare all constants in C#
	/// </summary>
	[ComVisible(true)]
	public enum NMSchema
	{
		//
		// Name mapping sections
		//
		Index = 0,
		/// <summary>
		/// Values are assigned in order from Index = 0, so inserting a member renumbers every
		/// member after it.
		/// </summary>
		Name,
		Type_Text,
		Type_Text_Index,
		Type_Index,
		Type_NativeText,
		Type_NativeText_Index,
		Type_UnicodeString,
		Type_UnicodeString_Index,
		Type_GroupName_Text,
		Type_GroupName_Text_Index,
		Type_DisplayMemberPath,
        /// <summary>
        /// Marks the highest valid schema; update it when a new last member is added.
        /// </summary>
        LastNMSchema = NMSchema.Type_DisplayMemberPath,
		NoSchema = -1
	}
}
