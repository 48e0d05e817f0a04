/*
 * Program entry point. The static constructor forces the System, Forms, UMain and UOrderFrm unit
 * constructors in that order before Main runs. Main initializes the shared Application, then
 * creates the main form and then the order form through CreateForm, storing each result back into
 * that unit's static field. Run is called last, only after both forms exist.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Orders.Units
{
    public sealed class Orders
    {
        
        static Orders()
        {
            // Each RunClassConstructor call runs that unit's static constructor once; the order
            // here sets which unit is initialized first.
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Delphi.Units.System).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Forms).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(UMain.Units.UMain).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(UOrderFrm.Units.UOrderFrm).TypeHandle);
        }

        /// <summary>
        /// Puts the main thread in a single-threaded apartment, which COM-based UI objects such as
        /// IAutoComplete expect.
        /// </summary>
        [System.STAThreadAttribute]
        public static void Main()
        {
            // Application must be initialized before any form is created.
            Elrevia.Vcl.Units.Forms.Application.Initialize();
            Elrevia.Vcl.TApplication mainFormApplication = Elrevia.Vcl.Units.Forms.Application;
            UMain.TMainForm._Class mainFormClass = UMain.TMainForm._Class._Class_Var;
            // CreateForm takes the form variable as a ref object, so the current static value is
            // copied into a local first.
            object mainForm = UMain.Units.UMain.mainform;
            mainFormApplication.CreateForm(mainFormClass, ref mainForm);
            // The instance created by CreateForm is cast back with as; if it is not a TMainForm,
            // mainform ends up null.
            UMain.Units.UMain.mainform = mainForm as UMain.TMainForm;
            Elrevia.Vcl.TApplication orderFrmApplication = Elrevia.Vcl.Units.Forms.Application;
            UOrderFrm.TOrderFrm._Class orderFrmClass = UOrderFrm.TOrderFrm._Class._Class_Var;
            object orderFrm = UOrderFrm.Units.UOrderFrm.OrderFrm;
            // The order form is created second, after mainform has been assigned.
            orderFrmApplication.CreateForm(orderFrmClass, ref orderFrm);
            UOrderFrm.Units.UOrderFrm.OrderFrm = orderFrm as UOrderFrm.TOrderFrm;
            // Called only after both forms have been created and stored.
            Elrevia.Vcl.Units.Forms.Application.Run();
        }


    }
}
