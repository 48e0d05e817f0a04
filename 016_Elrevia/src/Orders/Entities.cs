using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;

namespace Orders
{
	public class ProductDescription
	{
		private string		_name;
		private string		_logoURI;
		private string		_miniLogoURI;
		private int			_price;
		private int 		_discount;
		
		public string Name				{ get { return _name; } }
		public string LogoURI			{ get { return _logoURI; } }
		public string MiniLogoURI		{ get { return _miniLogoURI; } }
		public int Price				{ get { return _price; } }
		public int Discount				{ get { return _discount; } }

		public ProductDescription(string productName, string logoURI, string miniLogoURI, int price, int discount)
		{
			_name			= productName;
			_logoURI		= logoURI;
			_miniLogoURI	= miniLogoURI;
			_price			= price;
			_discount		= discount;
		}
		
		/// <summary>
		/// Saved files refer to products by Name, so names must stay unique and unchanged.
		/// </summary>
		private static ProductDescription[] _products = {
			new ProductDescription("MyMoney",		"Images/MyMoney_big.ico",		"Images/MyMoney_small.ico",		100,	8),
			new ProductDescription("FamilyAlbum",	"Images/FamilyAlbum_big.ico",	"Images/FamilyAlbum_small.ico",	80,		15),
			new ProductDescription("ScreenSaver",	"Images/ScreenSaver_big.ico",	"Images/ScreenSaver_small.ico",	20,		10)
		};
		
		public static ProductDescription[] Products
		{
			get { return _products; }
		}
		public static ProductDescription GetProductDescriptionFromName(string productName)
		{
			foreach (ProductDescription descr in _products)
			{
				// Matching is exact and case-sensitive.
				if (descr.Name == productName)
					return descr;
			}
			// This otherwise will not ever happen. In case it does,
			// there is a guaranteed exception.
			return null;
		}
	}
	
	/// <summary>
	/// Each setter raises PropertyChanged only when the value really changes, and OrderList treats
	/// that as a modification.
	/// </summary>
	public class Order : INotifyPropertyChanged
	{
		private string				_name;
		private string				_street;
		private string				_city;
		private string				_state;
		private string				_zip;
		private string				_card;
		private string				_cardno;
		private ProductDescription	_product;
		private int					_quantity;
		private DateTime			_date;
		private DateTime			_expdate;
		
		public string Name
		{
			get { return _name; }
			set {
				if (_name != value)
				{
					_name = value;
					OnPropertyChanged("Name");
				}
			}
		}
		public ProductDescription Product
		{
			get { return _product; }
			set {
				if (_product != value)
				{
					_product = value;
					OnPropertyChanged("Product");
				}
			}
		}
		public int Quantity
		{
			get { return _quantity; }
			set {
				if (_quantity != value)
				{
					_quantity = value;
					OnPropertyChanged("Quantity");
				}
			}
		}
		public DateTime Date
		{
			get { return _date; }
			set {
				if (_date != value)
				{
					_date = value;
					OnPropertyChanged("Date");
				}
			}
		}
		public string Street
		{
			get { return _street; }
			set {
				if (_street != value)
				{
					_street = value;
					OnPropertyChanged("Street");
				}
			}
		}
		public string City
		{
			get { return _city; }
			set {
				if (_city != value)
				{
					_city = value;
					OnPropertyChanged("City");
				}
			}
		}
		public string State
		{
			get { return _state; }
			set {
				if (_state != value)
				{
					_state = value;
					OnPropertyChanged("State");
				}
			}
		}
		public string Zip
		{
			get { return _zip; }
			set {
				if (_zip != value)
				{
					_zip = value;
					OnPropertyChanged("Zip");
				}
			}
		}
		public string Card
		{
			get { return _card; }
			set {
				if (_card != value)
				{
					_card = value;
					OnPropertyChanged("Card");
				}
			}
		}
		public string CardNo
		{
			get { return _cardno; }
			set {
				if (_cardno != value)
				{
					_cardno = value;
					OnPropertyChanged("CardNo");
				}
			}
		}
		public DateTime ExpDate
		{
			get { return _expdate; }
			set {
				if (_expdate != value)
				{
					_expdate = value;
					OnPropertyChanged("ExpDate");
				}
			}
		}
		
		// INotifyPropertyChanged implementation
		
		public event PropertyChangedEventHandler PropertyChanged;

		private void OnPropertyChanged(string propertyName)
		{
			if (PropertyChanged != null)
				PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
		}
	}
	
	public class OrderList : ObservableCollection<Order>
	{
		/// <summary>
		/// The member order is the column order in the file. SaveToFile writes the columns by hand
		/// in the same order, so both must change together.
		/// </summary>
		enum FileField
		{
	   		Name,
	   		Product,
	   		Quantity,		
	   		Date,	
	   		Street,
	   		City,
	   		State,
	   		Zip,
	   		Card,
	   		CardNo,
	   		ExpDate
	   	}
	   	
		private bool	_modified;
		   	
		public bool Modified
		{
			get { return _modified; }
		}
		
		public OrderList()
		{
			_modified = false;
		}

		public void NewList()
		{
			Clear();
			_modified = false;
		}

		public bool LoadFromFile(string  fileName)
		{
			Clear();

			StreamReader file;
		   	try
		   	{
		   		file = File.OpenText(fileName);
		   	}
		   	catch
		   	{	// includes the case that the file does not exist
		   		return false;
		   	}
		   	
			string line;	// one line of file
			string field;	// one field in a line
			         		
		   	int 	i;	// field number
		   	int		pos, nextpos;	// current position
		   	
			Order	order;			   		        	
			
			try
			{
				while ((line = file.ReadLine()) != null)
				{
					order = new Order();
					i = 0;
					pos = 0;
					nextpos = pos;
			    	
			    	// Parse the next line into substrings
			    	// SLOW! SLOW! SLOW!
			    	
			    	while (pos < line.Length && i < Enum.GetValues(typeof(FileField)).Length)
			    	{	// while we have not hit the end of the line or the end of the record
			    		// and we haven not read too many fields
			    		
			    		nextpos = line.IndexOf("\t", pos);
			    		if (nextpos == -1)
			    			nextpos = line.Length;
			    		field = line.Substring(pos, nextpos - pos);
			    		
			   			pos = nextpos + 1;	// there must be the character of the tab skipped
		    	    	// (the line is read in with ReadLine so the \n is not read, but the and that it's tab must be accounted for)
		    	    	
			    		// Store the substring in the appropriate field of the order object
			    		switch ((FileField) i)
			    		{
			    			case FileField.Name:
			    				order.Name = field;
			    				break;
			    			case FileField.Product:
			    				order.Product = ProductDescription.GetProductDescriptionFromName(field);
			    				break;
			    			case FileField.Quantity:
			    				// A bad number throws out of LoadFromFile instead of returning
			    				// false; the finally block still closes the file.
			    				order.Quantity = int.Parse(field);
			    				break;			
			    			case FileField.Date:
			    				// Dates are stored as OLE Automation day counts, where the
			    				// fraction is the time of day (0.5 is noon). Both directions use
			    				// the current culture's decimal separator.
			    				order.Date = DateTime.FromOADate(Convert.ToDouble(field));
			    				break;	
			    			case FileField.Street:
			    				order.Street = field;
			    				break;
			    			case FileField.City:
			    				order.City = field;
			    				break;
			    			case FileField.State:
			    				order.State = field;
			    				break;
			    			case FileField.Zip:
			    				order.Zip = field;
			    				break;
			    			case FileField.Card:
			    				order.Card = field;
			    				break;
			    			case FileField.CardNo:
			    				order.CardNo = field;
			    				break;
			    			case FileField.ExpDate:
			    				order.ExpDate = DateTime.FromOADate(Convert.ToDouble(field));
			    				break;
			   		    	}
			    		i++;
			    	}
			    	
			    	// One short or empty line fails the whole load and drops the orders already
			    	// read.
			    	if (i < Enum.GetValues(typeof(FileField)).Length)
			    	{	// Not enough fields have been read.
			    		// There is no exception for the data is what it is.
			    		// Hence we return.
		    	    	Clear();
		    	    	return false;
			    	}
			    	
		   	    	Add(order);	// no exceptions
				}
				
				// Each Add set Modified, so it is reset once the whole file has loaded.
				_modified = false;
		    	return true;    
	    	}
	    	finally
	    	{
	    		file.Close();
	    	}
		}
		
		public bool SaveToFile(string fileName)
		{
			StreamWriter file;
		   	try
		   	{
		   		// CreateText overwrites an existing file.
		   		file = File.CreateText(fileName);
		   	}
		   	catch
		   	{
		 		return false;
		  	}
			
			string line;
			try
			{
				foreach (Order order in this)
				{
					line = "";
					line += order.Name;					line += "\t";
					// Every order needs a Product here, or this line throws.
					line += order.Product.Name;			line += "\t";
					line += order.Quantity;				line += "\t";
					line += order.Date.ToOADate();		line += "\t";
					line += order.Street;				line += "\t";
					line += order.City;					line += "\t";
					line += order.State;				line += "\t";
					line += order.Zip;					line += "\t";
					line += order.Card;					line += "\t";
					line += order.CardNo;				line += "\t";
					line += order.ExpDate.ToOADate();
				
                    file.WriteLine(line);
				}
			}
			finally
			{
				// Closed also when a line throws, so the file is not left open.
				file.Close();
			}
			_modified = false;
			return true;
		}
		
		protected override void OnCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
		{
			// Marks the collection as modified whenever any item is added or removed
			// Note that a change to a Name or whatever in an order is NOT a modification, as it creates a ChangeItem event
			
			base.OnCollectionChanged(e);
			_modified = true;
		}
		
		/// <summary>
		/// Any property change on a listed order marks the list as modified.
		/// </summary>
		protected void OnItemPropertyChanged(System.Object sender, PropertyChangedEventArgs args)
		{
			_modified = true;
		}
		
		// Deal with attaching event listeners to Item's PropertyChanged notifications
		// listen: http://msdn.microsoft.com/en-us/library/ms668610.aspx
		
		protected override void InsertItem(int  index, Order item) 
		{
			base.InsertItem(index, item);
			item.PropertyChanged += new PropertyChangedEventHandler(OnItemPropertyChanged);
		}
		
		protected override void SetItem(int  index, Order item)
		{
			// The replaced order stops marking the list, the new one starts.
			this[index].PropertyChanged -= new PropertyChangedEventHandler(OnItemPropertyChanged);
			base.SetItem(index, item);
			item.PropertyChanged += new PropertyChangedEventHandler(OnItemPropertyChanged);
		}
		
		protected override void RemoveItem(int  index)
		{
			Order item = this[index];
			// Removing a new delegate instance works because delegates compare by target and
			// method.
			item.PropertyChanged -= new PropertyChangedEventHandler(OnItemPropertyChanged);
			base.RemoveItem(index);
		}
		
		protected override void ClearItems() 
		{
			// Handlers are detached before the base class empties the list and the items can no
			// longer be reached.
			foreach (Order item in this) 
			{
				item.PropertyChanged -= new PropertyChangedEventHandler(OnItemPropertyChanged);
			}
			base.ClearItems();
		}
	}
}
