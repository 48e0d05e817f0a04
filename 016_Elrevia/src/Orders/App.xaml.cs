/*
 * Keeps the application-wide order list and the current document name. Assigning the name also
 * retitles MainWindow, so it must not be set before that window exists.
 */
using System.Windows;

namespace Orders
{
	public partial class App : Application
	{
		public const int DiscountNum = 10;
		public const int DefaultOrderValidityMonths = 18;
		public const string DefaultCard = "VISA";
		
		// ==== Properties ====

		public OrderList Orders
		{
			get { return _orders; }
		}

		string _documentFileName;			
		public string DocumentFileName
		{
			get { return _documentFileName; }
			set 
			{
				_documentFileName = value;
				// Update the title of the application
				int NameLength=0;
				// Null counts as length 0, so null and "" both give the bare title, while "a.tbl"
				// gives "OrdersDemo - a.tbl".
				if (value != null)
					NameLength = value.Length;
				if (NameLength == 0)
					MainWindow.Title = "OrdersDemo";
				else
					MainWindow.Title = "OrdersDemo - " + value;
			}
		}
		
		// ==== Attributes ====

		private OrderList _orders = new OrderList();
		
		// ==== METHODS ====

		public App()
		{
			InitializeComponent();
		}
	}
}
