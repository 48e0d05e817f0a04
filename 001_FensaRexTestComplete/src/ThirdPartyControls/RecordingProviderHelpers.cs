using System;
using System.Reflection;

namespace FensaRex.TestComplete.ThirdPartyControls
{
	/// <summary>
	/// Provides helper methods for recording providers
	/// </summary>
    //$AT=RecordingProviderHelpers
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
			// Returns null if no loaded assembly has the type or if searching throws.
			Type t = null;
			try
			{
				// Get the loaded assemblies.
				AppDomain MyDomain = AppDomain.CurrentDomain;
				Assembly[] AssembliesLoaded = MyDomain.GetAssemblies();

				// Find the Type
				foreach( Assembly a in AssembliesLoaded)
				{
					// False makes GetType return null instead of throwing for a missing type.
					t=a.GetType(TypeName, false);
					if(t!=null) 
						break;
				}
			}
			catch
			{}
			return t;
		}

    }

}
