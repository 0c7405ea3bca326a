/*
 * Value converters that map a truth test on a bound value to Visibility. Switches invert the test
 * and choose Collapsed or Hidden for the false case.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

namespace AutoCAD.Extensions.UI.Converters
{
    public abstract class BooleanConverter
    {
        public bool Reverse { get; set; }
    }

    public abstract class VisibilityConverter
    {
        public bool Collapse { set; get; }
        public bool Reverse { set; get; }
    }

    public abstract class SingleVisibilityConverter : VisibilityConverter, IValueConverter
    {
        protected abstract bool isTrue(object value, object parameter = null);

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Visible when the test differs from Reverse, which acts as an XOR: with Reverse true
            // and a false test the result is Visible. Otherwise Collapse picks Collapsed over
            // Hidden.
            return isTrue(value, parameter) != Reverse
                ? Visibility.Visible
                : Collapse
                    ? Visibility.Collapsed
                    : Visibility.Hidden;
        }

        public abstract object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture);
    }

    public class BooleanVisibilityConverter : SingleVisibilityConverter
    {
        protected override bool isTrue(object value, object parameter = null)
        {
            // Only a boxed true counts; null and non-bool values are treated as false.
            return value is bool v && v;
        }

        public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Maps Visible back to !Reverse, and Hidden or Collapsed to Reverse. A value that is
            // not a Visibility fails the cast.
            return (Visibility)value == Visibility.Visible ? !Reverse : Reverse;
        }
    }
}
