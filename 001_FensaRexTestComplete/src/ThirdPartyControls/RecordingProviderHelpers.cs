using System;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls
{
	/// <summary>
	/// Provides helper methods for recording providers
	/// </summary>
    public class RecordingProviderHelpers
    {
		/// <summary>
		/// Finds a type by name.
		/// </summary>
        /// <remarks>
        /// Using reflection can generate a file-not-found or bad-image errors; 
        /// this method ignores those errors.
        /// </remarks>
		/// <param name="TypeName">A valid type name (with optional namespace and assembly names).</param>
		/// <returns>The requested type if found; otherwise null.</returns>
		public static Type FindType(string TypeName)
		{
			// Returns null if no loaded assembly has the type; an assembly that throws is passed
			// over.
			Type t = null;
			// Get the loaded assemblies.
			AppDomain MyDomain = AppDomain.CurrentDomain;
			Assembly[] AssembliesLoaded = MyDomain.GetAssemblies();

			// Find the Type
			foreach( Assembly a in AssembliesLoaded)
			{
				try
				{
					// False makes GetType return null instead of throwing for a missing type.
					t=a.GetType(TypeName, false);
				}
				catch
				{}
				if(t!=null) 
					break;
			}
			// A name with an assembly part is resolved by the runtime.
			if (t == null && TypeName.IndexOf(',') != -1)
			{
				try
				{
					t = Type.GetType(TypeName, false);
				}
				catch
				{}
			}
			return t;
		}

    }

}
