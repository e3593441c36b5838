/*
 * Maps an int to visibility in two modes. Without a parameter it hides zero and shows every other
 * value, including non-int values. With a parameter such as 3 it shows only the value 3.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls;

[ValueConversion(typeof(int), typeof(Visibility))]
public sealed class IntInverseVisibilityConverter : IValueConverter
{
  public object Convert(object value, Type targetType, object? parameter, CultureInfo culture) =>
    parameter == null ? value as int? == 0 ? Visibility.Collapsed : Visibility.Visible : value as int? == System.Convert.ToInt32(parameter) ? Visibility.Visible : Visibility.Collapsed;

  public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => throw new NotSupportedException();
}
