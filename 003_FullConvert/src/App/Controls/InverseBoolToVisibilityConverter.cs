/*
 * Binding converter that shows an element when the bound boolean is false and collapses it when
 * true.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace App.Controls
{
   [ValueConversion(typeof(bool),typeof(Visibility))]
   public sealed class InverseBoolToVisibilityConverter : IValueConverter
   {
      public InverseBoolToVisibilityConverter() {}

      public object Convert(object value,Type targetType,object parameter,System.Globalization.CultureInfo culture)
      {
         // The unguarded cast throws on null or non-boolean input.
         return !(bool)value ? Visibility.Visible : Visibility.Collapsed;
      }

      public object ConvertBack(object value,Type targetType,object parameter,System.Globalization.CultureInfo culture)
      {
         return null;
      }
   }
}
