/*
 * Sets up a unit class whose static constructor first forces static initialization of six other
 * unit types, then calls InitializeUnit, which has an empty body.
 */
namespace Elrevia.Vcl.Units
{
    public sealed class Contnrs
    {
        static Contnrs()
        {
            // RunClassConstructor runs a type's static constructor at most once, so these calls
            // fix the order in which the dependencies initialize.
            global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Delphi.Units.System).TypeHandle);
            global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(SysUtils).TypeHandle);
            global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Classes).TypeHandle);
            global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Math).TypeHandle);
            global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(RTLConsts).TypeHandle);
            global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Variants).TypeHandle);
            InitializeUnit();
        }

        public Contnrs()
        {
        }

        public static void InitializeUnit()
        {
        }

        /// <summary>
        /// Holds private static fields, one for each of three container types.
        /// </summary>
        private static class UnitState
        {
            private static TObjectList TObjectList;
            private static TOrderedList TOrderedList;
            private static TStack TStack;
        }
    }
}
