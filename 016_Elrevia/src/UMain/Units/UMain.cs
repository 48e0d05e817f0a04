/*
 * Unit holder that keeps the main form in a static field and, in its static constructor, forces
 * the class constructors of the System unit, the Windows, UI, data-grid and variant units, and
 * UOrderFrm, in a fixed order, before calling an empty InitializeUnit. UOrderFrm's static
 * constructor also forces this one, so the two units depend on each other. The runtime does not
 * restart a static constructor already running on the same thread, so whichever unit is touched
 * first runs to completion while the other sees it only partly initialized.
 */
using RTL = Elrevia.Delphi.RTL;

namespace UMain.Units
{
    public sealed class UMain
    {

        /// <summary>
        /// Assigned by Orders.Main after CreateForm returns, and stays null until then.
        /// </summary>
        public static TMainForm mainform;

        static UMain()
        {
            // Each call runs that unit's static constructor at most once; the order of the list is
            // the order in which the units are initialized.
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Delphi.Units.System).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Windows).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Messages).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.SysUtils).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Classes).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Graphics).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Controls).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Forms).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Dialogs).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Menus).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Grids).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.DBGrids).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.ComCtrls).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.ImgList).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.ToolWin).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Variants).TypeHandle);
            // When UOrderFrm is initialized first, this call returns at once because its
            // constructor is already running on the thread. UOrderFrm.Products is set by then, but
            // OrderFrm is still null.
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(UOrderFrm.Units.UOrderFrm).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.StdCtrls).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Mask).TypeHandle);
            // Runs only after every listed unit has been forced; its body is empty.
            InitializeUnit();
        }

        public static void InitializeUnit()
        {
        }

        private class TypeReferences
        {
            private TMainForm TMainForm;
        }
    }
}
