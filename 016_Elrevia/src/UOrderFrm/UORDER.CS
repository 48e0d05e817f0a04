using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.ComponentModel;

using Elrevia.Delphi;
using Elrevia.Delphi.System;
using Elrevia.Vcl;
using Elrevia.Vcl.Units;

namespace UOrderFrm
{
    [TUnitName("UOrderFrm")]
    public class TDateParser : TStringList
    {
        ushort /*Word*/ FDay;
        ushort /*Word*/ FMonthIndex;
        String FMonthString;
        ushort /*Word*/ FYear;
        String FDateString;
        bool FParseError;
        void SetDay(ushort /*Word*/ AValue)
        {
            if (FDay != AValue)
            {
                FDay = AValue;
                UpdateStrings();
            }
        }

        void SetMonthIndex(ushort /*Word*/ AValue)
        {
            if (FMonthIndex != AValue)
            {
                FMonthIndex = AValue;
                switch (AValue)
                {
                    case 1:
                        FMonthString = "January";
                        break;
                    case 2:
                        FMonthString = "February";
                        break;
                    case 3:
                        FMonthString = "March";
                        break;
                    case 4:
                        FMonthString = "April";
                        break;
                    case 5:
                        FMonthString = "May";
                        break;
                    case 6:
                        FMonthString = "June";
                        break;
                    case 7:
                        FMonthString = "July";
                        break;
                    case 8:
                        FMonthString = "August";
                        break;
                    case 9:
                        FMonthString = "September";
                        break;
                    case 10:
                        FMonthString = "October";
                        break;
                    case 11:
                        FMonthString = "November";
                        break;
                    case 12:
                        FMonthString = "December";
                        break;
                    default:
                        FMonthString = "Unknown index";
                        break;
                }

                UpdateStrings();
            }
        }

        void SetYear(ushort /*Word*/ AValue)
        {
            if (FYear != AValue)
            {
                FYear = AValue;
                UpdateStrings();
            }
        }

        void SetDateString(String AValue)
        {
            if (String.CompareOrdinal(FDateString, AValue) != 0)
            {
                try
                {
                    FParseError = false;
                    ParseDate(SysUtils.StrToDate(AValue));
                }
                catch (Exception)
                {
                    FParseError = true;
                }

                FDateString = AValue;
            }
        }

        void UpdateStrings()
        {
            FDateString = Convert.ToString(FDay) + Convert.ToString(FMonthIndex) + Convert.ToString(FYear);
            Text = "";
            this.Add(Convert.ToString(FDay));
            this.Add(Convert.ToString(FMonthIndex));
            this.Add(MonthString);
            this.Add(Convert.ToString(FYear));
        }

        public void ParseDate([TDate] TDateTime AValue)
        {
            ushort AYear = 0, AMonth = 0, ADay = 0;
            SysUtils.DecodeDate(AValue, ref AYear, ref AMonth, ref ADay);
            Year = AYear;
            MonthIndex = AMonth;
            Day = ADay;
            UpdateStrings();
        }

        [Browsable(false)]
        public ushort /*Word*/ Day
        {
            get
            {
                return FDay;
            }

            set
            {
                SetDay(value);
            }
        }

        [Browsable(false)]
        public ushort /*Word*/ MonthIndex
        {
            get
            {
                return FMonthIndex;
            }

            set
            {
                SetMonthIndex(value);
            }
        }

        [Browsable(false)]
        public String MonthString
        {
            get
            {
                return FMonthString;
            }

        }

        [Browsable(false)]
        public ushort /*Word*/ Year
        {
            get
            {
                return FYear;
            }

            set
            {
                SetYear(value);
            }
        }

        [Browsable(false)]
        public String DateString
        {
            get
            {
                return FDateString;
            }

            set
            {
                SetDateString(value);
            }
        }

        [Browsable(false)]
        public bool ParseError
        {
            get
            {
                return FParseError;
            }

        }

        public TDateParser()
        {
        }

		[ComVisible(false)]
		[CLSCompliantAttribute(false)]
		public new class _Class : TStringList._Class
		{
			public static _Class _Class_Var;
			
			public _Class()
			{
				FInstanceTypeHandle = typeof(TDateParser).TypeHandle;
				FClassParent = TStringList._Class_Var;
			}
			static _Class()
			{
				_Class_Var = new _Class();
				RuntimeHelpers.RunClassConstructor(typeof(TDateParser).TypeHandle);
			}
			
			public override object __Create()
			{
				return new TDateParser();
			}

		}

    }

    [TUnitName("UOrderFrm")]
    public class TOrderFrm : TForm
    {
        public TLabel Label1;
        public TLabel Label2;
        public TLabel Label3;
        public TLabel Label5;
        public TLabel Label6;
        public TLabel Label7;
        public TLabel Label8;
        public TLabel Label9;
        public TLabel Label11;
        public TLabel Label12;
        public TLabel Label13;
        public TButton OKButton;
        public TButton CancelButton;
        public TEdit CustomerName_Edit;
        public TComboBox Product_ComboBox;
        public TEdit Qty_Edit;
        public TLabel Label15;
        public TEdit UnitPrice_Edit;
        public TLabel Label16;
        public TEdit Total_Edit;
        public TMaskEdit Date_Edit;
        public TEdit Street_Edit;
        public TEdit City_Edit;
        public TEdit State_Edit;
        public TEdit Zip_Edit;
        public TEdit CardNo_Edit;
        public TMaskEdit ExpireDate_Edit;
        public TRadioButton VISA_RadioButton;
        public TRadioButton MasterCard_RadioButton;
        public TRadioButton AE_RadioButton;
        public TBevel Bevel1;
        public TUpDown Qty_UpDown;
        public TLabel Label4;
        public TEdit Discount_Edit;
        public TBevel Bevel2;
        public TBevel Bevel3;

	
		public TOrderFrm(Component AOwner)
			: base(AOwner)
		{
		}
		
        [TIdentifier("CreateNew")]
		public TOrderFrm(Component AOwner, int Dummy = 0, [In] TCreateNewOptions Options = 0)
			: base(AOwner, Dummy, Options)
		{
		}
			
		[ComVisible(false)]
		[CLSCompliantAttribute(false)]
		public new class _Class : TForm._Class
		{
			public static _Class _Class_Var;
			
			public _Class()
			{
				FInstanceTypeHandle = typeof(TOrderFrm).TypeHandle;
				FClassParent = TForm._Class_Var;
			}
			static _Class()
			{
				_Class_Var = new _Class();
				RuntimeHelpers.RunClassConstructor(typeof(TOrderFrm).TypeHandle);
			}
			
			public override object __Create(Component AOwner)
			{
				return new TOrderFrm(AOwner);
			}
			public override object __Create(Component AOwner, int Dummy = 0, [In] TCreateNewOptions Options = 0)
			{
				return new TOrderFrm(AOwner, Dummy, Options);
			}

		}
    }

    
}
