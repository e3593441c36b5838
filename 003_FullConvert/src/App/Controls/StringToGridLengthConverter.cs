/*
 * Binding converter that gives a grid row or column one star of space when the bound string has
 * content, and zero pixels otherwise.
 */
using System;
using System.Windows;
using System.Windows.Data;
using Util.Extensions;

namespace App.Controls
{
   [ValueConversion(typeof(string),typeof(GridLength))]
   public sealed class StringToGridLengthConverter : IValueConverter
   {
      public StringToGridLengthConverter() {}

      public object Convert(object value,Type targetType,object parameter,System.Globalization.CultureInfo culture)
      {
         // The direct cast throws for a non-string value, while null passes on to HasContent.
         return ((string)value).HasContent()
                   ? new GridLength(1,GridUnitType.Star)
                   : new GridLength(0);
      }

      public object ConvertBack(object value,Type targetType,object parameter,System.Globalization.CultureInfo culture)
      {
         return null;
      }
   }
}
