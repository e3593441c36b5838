/*
 * The opposite of IntInverseVisibilityConverter. With no parameter it shows only zero; with a
 * parameter such as 5 it shows every value except 5, including non-int values.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls;

[ValueConversion(typeof(int), typeof(Visibility))]
public sealed class IntToVisibilityConverter : IValueConverter
{
  public object Convert(object value, Type targetType, object? parameter, CultureInfo culture)
  {
    var i = value as int?;
    var r = parameter == null
      ? i == 0 ? Visibility.Visible : Visibility.Collapsed
      : i != System.Convert.ToInt32(parameter) ? Visibility.Visible : Visibility.Collapsed;
    return r;
  }

  public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) =>
    throw new NotSupportedException();
}
