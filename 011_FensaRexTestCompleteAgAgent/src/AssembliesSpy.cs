using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Browser;

namespace FensaRex.TestComplete.AgAgent
{
    /// <summary>
    /// a class for storing all assemblies which are being watched (spied)
    /// </summary>
    public class AssembliesSpy
    {

        #region IAssemblyProvider

        /// <summary>
        /// this inteface represents a general access protocol to a target assembly
        /// </summary>
        private interface IAssemblyProvider
        {
            /// <summary>
            /// this method should return an instance of target assembly
            /// </summary>
            /// <returns>an assembly</returns>
            Assembly GetAssembly();
        }

        #endregion

        #region DefaultAssemblyProvider
        /// <summary>
        /// this class represents a default assembly provider which uses the weak reference principle
        /// </summary>
        private class DefaultAssemblyProvider : IAssemblyProvider
        {

            #region Fields

            /// <summary>
            /// our assembly weak reference
            /// </summary>
            private WeakReference userAssembly = new WeakReference(null);

            #endregion

            #region Constructors

            /// <summary>
            /// constructs an instance of this class
            /// </summary>
            /// <param name="userAssembly">assembly which will be watched</param>
            internal DefaultAssemblyProvider(Assembly userAssembly)
            {
                // Held weakly so watching an assembly never keeps it alive; GetAssembly returns
                // null once it is collected.
                this.userAssembly.Target = userAssembly;
            }

            #endregion

            #region IAssemblyProvider Members

            /// <summary>
            /// returns an instance of provided assembly or null if it's already garbage collected
            /// </summary>
            /// <returns>an assembly instance or null</returns>
            public Assembly GetAssembly()
            {
                object assembly = userAssembly.Target;
                return assembly != null ? assembly as Assembly : null;
            }

            #endregion
        }
        #endregion

        #region Fields

        /// <summary>
        /// we've been asked to register assemblies
        /// </summary>
        static List<IAssemblyProvider> registeredAssemblies = new List<IAssemblyProvider>();

        #endregion

        #region Static methods

        /// <summary>
        /// this method registeres an assembly which would be watched
        /// </summary>
        /// <param name="assembly">an assembly to register</param>
        public static void RegisterAssembly(Assembly assembly)
        {
            if (assembly == null) return;
            lock (registeredAssemblies)
            {
                // Runs inside the list lock because AddAssembly both prunes and appends the shared
                // provider list.
                AddAssembly(assembly);
            }
        }

        /// <summary>
        /// this method returns an assembly provider to use
        /// </summary>
        /// <param name="assembly">an assembly to provide</param>
        /// <returns>an instance of assembly provider</returns>
        private static IAssemblyProvider CreateAssemblyProvider(Assembly assembly)
        {
            return new DefaultAssemblyProvider(assembly);
        }

        /// <summary>
        /// this method adds an assembly to watch
        /// </summary>
        /// <param name="assembly">assemb;y to watch</param>
        private static void AddAssembly(Assembly assembly)
        {
            // Pruning dead providers first also gives the live assemblies used to skip a duplicate
            // registration.
            List<Assembly> currentAssemblies = ValidateAssemblies();
            if (!currentAssemblies.Contains(assembly))
            {
                registeredAssemblies.Add(CreateAssemblyProvider(assembly));
            }
        }

        /// <summary>
        /// this method removes an assembly from currently watched
        /// </summary>
        /// <param name="assembly">an assembkly to remove</param>
        private static void RemoveAssembly(Assembly assembly)
        {
            IAssemblyProvider t = null;
            Assembly check;
            foreach (var assemblyProvider in registeredAssemblies)
            {
                check = assemblyProvider.GetAssembly();
                // Reference identity is used, and providers whose assembly was already collected
                // are skipped.
                if (check != null && object.ReferenceEquals(check, assembly))
                {
                    t = assemblyProvider;
                    break;
                }
            }
            if (t != null)
            {
                registeredAssemblies.Remove(t);
            }
        }

        /// <summary>
        /// this method validates currently watched assemblies
        /// </summary>
        /// <returns>a list of valid assemblies</returns>
        private static List<Assembly> ValidateAssemblies()
        {
            // Not thread safe on its own: it removes entries from the shared list, so callers must
            // hold its lock. Removal is done after the loop because changing a List while
            // enumerating it throws.
            List<Assembly> validAssemblies = new List<Assembly>();
            List<IAssemblyProvider> invalidAssemblies = new List<IAssemblyProvider>();
            Assembly assembly;
            foreach (IAssemblyProvider assemblyProvider in registeredAssemblies)
            {
                assembly = assemblyProvider.GetAssembly();
                if (assembly != null)
                {
                    validAssemblies.Add(assembly);
                }
                else
                {
                    invalidAssemblies.Add(assemblyProvider);
                }
            }
            foreach (var invalid in invalidAssemblies)
            {
                registeredAssemblies.Remove(invalid);
            }
            return validAssemblies;
        }

        /// <summary>
        /// this method returns a list of assemblies we're watching
        /// </summary>
        /// <returns>a list of currently watched assemblies</returns>
        internal static List<Assembly> GetAssemblies()
        {
            List<Assembly> currentAssemblies = null;
            lock (registeredAssemblies)
            {
                // The returned list is a new snapshot holding strong references, so these
                // assemblies stay alive while the caller keeps it.
                currentAssemblies = ValidateAssemblies();
            }
            return currentAssemblies;
        }
        #endregion
    }
}
