/*
 * Inverts a boolean into visibility: true hides the element but keeps its layout space, and false
 * shows it. Converting back always gives null.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls;

[ValueConversion(typeof(bool), typeof(Visibility))]
public sealed class BoolToVisibilityConverter2 : IValueConverter
{
  public object Convert(object value, Type targetType, object parameter, CultureInfo culture) =>
    (bool)value ? Visibility.Hidden : Visibility.Visible;

  public object? ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) =>
    null;
}
