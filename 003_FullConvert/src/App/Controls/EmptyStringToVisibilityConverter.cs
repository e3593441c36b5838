/*
 * Shows an element when a bound text is blank and hides it otherwise.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using Util.Extensions;

namespace App.Controls
{
    [ValueConversion(typeof(string), typeof(Visibility))]
    public sealed class EmptyStringToVisibilityConverter : IValueConverter
    {
        public EmptyStringToVisibilityConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A non-string value becomes null through the as cast before the IsNullOrWhiteSpace
            // check; any text with a non-whitespace character gives Hidden.
            return (value as string).IsNullOrWhiteSpace() ? Visibility.Visible :
                Visibility.Hidden;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
