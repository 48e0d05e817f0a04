/*
 * Collects the assemblies visible to the agent and finds types by name. Deployment assemblies are
 * loaded once from the deployment's parts and cached in a static list guarded by a lock.
 * GetAssemblies copies that list, then appends the assemblies reported by AssembliesSpy and the
 * core library, skipping duplicates. FindType searches only the cached deployment assemblies and
 * matches full names exactly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Resources;
using System.Windows.Browser;

namespace FensaRex.TestComplete.AgAgent.Core
{
	public class AssembliesAgent
	{
		[return: System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "This is generated generic." )]
		internal static List<Assembly> GetAssemblies()
		{
			// Starts from a copy, so adding to retval never changes the shared cache.
			List<Assembly> retval = GetDeploymentAssemblies();

			List<Assembly> addAssemblies = AssembliesSpy.GetAssemblies();
			foreach( Assembly assembly in addAssemblies )
			{
				if( !retval.Contains( assembly ) )
					retval.Add( assembly );
			}

			Assembly mscorLibAssembly = typeof( object ).Assembly;
			if( mscorLibAssembly != null )
			{
				if( !retval.Contains( mscorLibAssembly ) )
					retval.Add( mscorLibAssembly );
			}

			return retval;
		}

		/// <summary>
		/// Returns null when no deployment assembly has that exact full name, or when that assembly
		/// has no type with that full name. Assemblies that come only from AssembliesSpy are not
		/// searched.
		/// </summary>
		internal static Type FindType( string assemblyName, string typeName )
		{
			Assembly assembly = FindAssembly( assemblyName );
			if( assembly == null )
				return null;
			return FindType( assembly, typeName );
		}

		static Assembly FindAssembly( string assemblyName )
		{
			Assembly retval = null;

			lock( deploymentAssembliesLock )
			{
				RetrieveDeploymentAssemblies();
				foreach( Assembly assembly in deploymentAssemblies )
				{
					if( assembly.FullName == assemblyName )
					{
						retval = assembly;
						break;
					}
				}
			}

			return retval;
		}

		static Type FindType( Assembly assembly, string typeName )
		{
			// FullName is compared with ==, which is ordinal and case-sensitive, so nested types
			// must be given in the '+' form.
			Type[] types = assembly.GetTypes();
			foreach( Type type in types )
			{
				if( type.FullName == typeName )
					return type;
			}

			return null;
		}

		[return: System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "This is generated generic." )]
		static List<Assembly> GetDeploymentAssemblies()
		{
			List<Assembly> retval = new List<Assembly>();

			lock( deploymentAssembliesLock )
			{
				RetrieveDeploymentAssemblies();
				retval.AddRange( deploymentAssemblies );
			}

			return retval;
		}

		static void RetrieveDeploymentAssemblies()
		{
			// The list is filled on the first call and then kept even if some parts failed to
			// load, so those parts are not retried.
			if( deploymentAssemblies != null )
				return;

			deploymentAssemblies = new List<Assembly>();

			foreach( AssemblyPart assemblyPart in Deployment.Current.Parts )
			{
				Assembly assembly = RetrieveAssemblyByAssemblyPart( assemblyPart );
				if( assembly != null )
					deploymentAssemblies.Add( assembly );
			}
		}

		static Assembly RetrieveAssemblyByAssemblyPart( AssemblyPart assemblyPart )
		{
			Assembly retval = null;
			try
			{
				// Each part is loaded from its resource stream by relative Source URI. Any
				// exception leaves retval null, and the part is skipped.
				StreamResourceInfo stream = Application.GetResourceStream( new Uri( assemblyPart.Source, UriKind.Relative ) );
				using( stream.Stream )
					retval = ( new AssemblyPart() ).Load( stream.Stream );
			}
			catch // prevent whole application from hanging
			{ }
			return retval;
		}

		// must only be accessed using deploymentAssembliesLock!
		static object deploymentAssembliesLock = new object();
		static List<Assembly> deploymentAssemblies = null;
	}
}
