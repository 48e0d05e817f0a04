/*
 * Unit holder for the order form. Its static constructor first builds the three-entry Products
 * table, then forces the System, Windows, UI, ExtCtrls, ComCtrls, UMain and Menus unit
 * constructors, and finally calls an empty InitializeUnit. Products is assigned before UMain is
 * forced, so it is already in place if UMain's constructor reaches back into this still-running
 * constructor. OrderFrm stays null until Orders.Main stores the form created by CreateForm.
 */
using RTL = Elrevia.Delphi.RTL;

namespace UOrderFrm.Units
{
    public sealed class UOrderFrm
    {

        /// <summary>
        /// readonly fixes only the array reference; the Product entries in it can still be changed.
        /// </summary>
        public static readonly Product[] Products;

        /// <summary>
        /// Set by Orders.Main from CreateForm's result, cast with as.
        /// </summary>
        public static TOrderFrm OrderFrm;

        static UOrderFrm()
        {
            // Product is a value type here: its fields are set one by one on unassigned locals,
            // and each whole value is then copied into its array slot.
            Product myMoney, familyAlbum, screenSaver;
            Product[] products = new Product[3];
            // firstSlot is a ref alias to products[0], so assigning to it writes straight into the
            // array.
            ref Product firstSlot = ref products[0];
            myMoney.Name = new byte[21];
            // Name ends up holding this 21-byte literal, stored as given.
            myMoney.Name = new byte[] { ((byte)7), ((byte)77), ((byte)121), ((byte)77), ((byte)111), ((byte)110), ((byte)101), ((byte)121), ((byte)255), ((byte)0), ((byte)0), ((byte)0), ((byte)72), ((byte)172), ((byte)109), ((byte)3), ((byte)108), ((byte)91), ((byte)109), ((byte)3), ((byte)8) };
            // Price and Discount are stored as written: 100 and 8 here, 80 and 15 for the second
            // entry, and 20 and 10 for the third.
            myMoney.Price = 100;
            myMoney.Discount = 8;
            // The local is copied into the array, so later changes to myMoney would not reach
            // products[0].
            firstSlot = myMoney;
            // The same pattern fills index 1 and then index 2, so the entries keep the order
            // myMoney, familyAlbum, screenSaver.
            ref Product secondSlot = ref products[1];
            familyAlbum.Name = new byte[21];
            familyAlbum.Name = new byte[] { ((byte)11), ((byte)70), ((byte)97), ((byte)109), ((byte)105), ((byte)108), ((byte)121), ((byte)65), ((byte)108), ((byte)98), ((byte)117), ((byte)109), ((byte)255), ((byte)0), ((byte)0), ((byte)0), ((byte)252), ((byte)172), ((byte)109), ((byte)3), ((byte)108) };
            familyAlbum.Price = 80;
            familyAlbum.Discount = 15;
            secondSlot = familyAlbum;
            ref Product thirdSlot = ref products[2];
            screenSaver.Name = new byte[21];
            screenSaver.Name = new byte[] { ((byte)11), ((byte)83), ((byte)99), ((byte)114), ((byte)101), ((byte)101), ((byte)110), ((byte)83), ((byte)97), ((byte)118), ((byte)101), ((byte)114), ((byte)255), ((byte)0), ((byte)0), ((byte)0), ((byte)176), ((byte)173), ((byte)109), ((byte)3), ((byte)108) };
            screenSaver.Price = 20;
            screenSaver.Discount = 10;
            thirdSlot = screenSaver;
            // Published only after all three slots are filled, so readers never see a partly built
            // table.
            Products = products;
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Delphi.Units.System).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Windows).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Messages).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.SysUtils).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Classes).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Graphics).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Controls).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Forms).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Dialogs).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.StdCtrls).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Mask).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.ExtCtrls).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.ComCtrls).TypeHandle);
            // If UMain's constructor is already running, this returns at once; if not, UMain's own
            // call back into this unit returns at once, seeing Products set and OrderFrm still
            // null.
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(UMain.Units.UMain).TypeHandle);
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Menus).TypeHandle);
            // Runs only after every listed unit has been forced; its body is empty.
            InitializeUnit();
        }

        public static void InitializeUnit()
        {
        }

        private class TypeReferences
        {
            private Product Product;

            private TDateParser TDateParser;

            private TOrderFrm TOrderFrm;
        }
    }
}
