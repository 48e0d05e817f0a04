using RTL = Elrevia.Delphi.RTL;

namespace Orders.Units
{
    public sealed class Orders
    {
        
        /// <summary>
        /// Runs before Main. Forcing UMain ahead of UOrderFrm makes UMain's static constructor the
        /// outer of the two that call each other.
        /// </summary>
        static Orders()
        {
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Delphi.Units.System).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Forms).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(UMain.Units.UMain).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(UOrderFrm.Units.UOrderFrm).TypeHandle);
        }

        [System.STAThreadAttribute]
        public static void Main()
        {
            Elrevia.Vcl.Units.Forms.Application.Initialize();
            Elrevia.Vcl.TApplication i = Elrevia.Vcl.Units.Forms.Application;
            UMain.TMainForm.wr l = UMain.TMainForm.wr.bfz;
            object d = UMain.Units.UMain.mainform;
            // In VCL the first form created becomes the main form, so this call stays ahead of the
            // order-entry form's.
            i.CreateForm(l, ref d);
            UMain.Units.UMain.mainform = d as UMain.TMainForm;
            Elrevia.Vcl.TApplication p = Elrevia.Vcl.Units.Forms.Application;
            UOrderFrm.TOrderFrm.yo r = UOrderFrm.TOrderFrm.yo.bhw;
            object f = UOrderFrm.Units.UOrderFrm.OrderFrm;
            p.CreateForm(r, ref f);
            UOrderFrm.Units.UOrderFrm.OrderFrm = f as UOrderFrm.TOrderFrm;
            Elrevia.Vcl.Units.Forms.Application.Run();
        }


    }
}
