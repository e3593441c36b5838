/*
 * Binding converter that shows an element only when the bound value is a string with content and
 * collapses it otherwise.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Util.Extensions;

namespace App.Controls
{
    [ValueConversion(typeof(string), typeof(Visibility))]
    public sealed class StringToVisibilityConverter : IValueConverter
   {
      public StringToVisibilityConverter() {}


        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The as-cast turns any non-string value into null before the HasContent check.
            return (value as string).HasContent() ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Only one-way bindings are supported, since converting back throws.
            throw new NotImplementedException();
        }
    }
}
