/*
 * Shows the element only when the bound int is greater than the parameter converted to int. With
 * parameter 2, a value of 3 shows and 2 collapses; non-int values always collapse.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls;

[ValueConversion(typeof(int), typeof(Visibility))]
public sealed class IntGreaterThanToVisibilityConverter : IValueConverter
{
  public object Convert(object value, Type targetType, object parameter, CultureInfo culture) =>
    value as int? > System.Convert.ToInt32(parameter) ? Visibility.Visible : Visibility.Collapsed;

  public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) =>
    throw new NotSupportedException();
}
