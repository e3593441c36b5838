/*
 * Shows an element only when a long value exceeds the converter parameter.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls
{
    [ValueConversion(typeof(long), typeof(Visibility))]
    public sealed class LongGreaterThanConverter : IValueConverter
    {
        public LongGreaterThanConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The parameter goes through Convert.ToInt64, so "5" works and null counts as 0. With
            // "5", a value of 6 is Visible, while 5 or a non-long value is Hidden.
            return value as long? > System.Convert.ToInt64(parameter) ?
                Visibility.Visible : Visibility.Hidden;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
