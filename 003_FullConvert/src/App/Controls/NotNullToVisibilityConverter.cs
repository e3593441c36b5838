/*
 * Reports whether a bound value is present.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls
{
    [ValueConversion(typeof(object), typeof(Visibility))]
    public sealed class NotNullToVisibilityConverter : IValueConverter
    {
        public NotNullToVisibilityConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Returns Visible for any non-null value and Collapsed for null; the parameter, target type
            // and culture are ignored.
            return value is not null ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
