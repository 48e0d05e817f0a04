/*
 * Turns a DateTime into short date text and parses edited text back. Both directions use the
 * thread's current culture, not the culture argument.
 */
using System;
using System.Windows.Data;

namespace Orders
{
	[ValueConversion(typeof(DateTime), typeof(String))]
	public class DateConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			return ((DateTime) value).ToShortDateString();
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string DateString = value.ToString();
			DateTime Date;
			// Text that fails to parse is returned unchanged rather than as a DateTime.
			return (DateTime.TryParse(DateString, out Date) ? Date : value);
		}
	}
}
