/*
 * Converts a double to a Station and back, mapping a null Station to null.
 */
using System.Windows.Data;
using AutoCAD.Extensions.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    [ValueConversion(typeof(double), typeof(Station))]
    public class DoubleStationConverter : IValueConverter
    {
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Unboxes directly, so any value that is not a boxed double throws
            // InvalidCastException.
            return new Station((double)value);
        }

        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return ((Station?)value)?.Value;
        }
    }
}
