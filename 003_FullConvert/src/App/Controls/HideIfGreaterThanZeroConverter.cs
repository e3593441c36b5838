/*
 * Shows the element only when the bound value is a double above zero. It collapses for zero, for
 * negatives, and for any non-double value such as a boxed int.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls;

[ValueConversion(typeof(double), typeof(Visibility))]
public sealed class HideIfGreaterThanZeroConverter : IValueConverter
{
  public object Convert(object value, Type targetType, object parameter, CultureInfo culture) =>
    value as double? > 0 ? Visibility.Visible : Visibility.Collapsed;

  public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) =>
    throw new NotSupportedException();
}
