/*
 * Binding converter that ties a radio-style choice to one value: forward it tells whether the
 * bound value equals the parameter, and back it returns the parameter only when checked.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace App.Controls
{
   public sealed class ValueEqualsConverter : IValueConverter
   {
      public ValueEqualsConverter()
      {
      }

      public object Convert(object value,Type targetType,object parameter,System.Globalization.CultureInfo culture)
      {
         // A null value yields null rather than false.
         return value?.Equals(parameter);
      }

      public object ConvertBack(object value,Type targetType,object parameter,System.Globalization.CultureInfo culture)
      {
         if(value == null || value.Equals(true) == false)
         {
            // DoNothing leaves the source unchanged, so unchecking one option never clears the
            // selection.
            return Binding.DoNothing;
         }

         return parameter;
      }
   }

}
