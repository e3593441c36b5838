/*
 * Maps a long to visibility, with opposite rules depending on whether a parameter is given.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls
{
    [ValueConversion(typeof(long), typeof(Visibility))]
    public sealed class LongToVisibilityConverter : IValueConverter
    {
        public LongToVisibilityConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Without a parameter, 0 is Visible and any other value, including null or a non-long,
            // is Hidden. With parameter "3", the value 3 is Hidden and everything else is Visible.
            return parameter is null ? value as long? == 0 ? Visibility.Visible : Visibility.Hidden :
                value as long? == System.Convert.ToInt64(parameter) ? Visibility.Hidden : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
