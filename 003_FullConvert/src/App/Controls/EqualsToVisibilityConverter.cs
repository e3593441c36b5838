/*
 * Shows an element only when the bound value equals the converter parameter. Converting back gives
 * the parameter for Visible and leaves the source unchanged for any other visibility.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace App.Controls;

public sealed class EqualsToVisibilityConverter : IValueConverter
{
  public object Convert(object value, Type targetType, object parameter, CultureInfo culture) =>
    Equals(value, parameter) ? Visibility.Visible : Visibility.Collapsed;

  public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) =>
    value.Equals(Visibility.Visible) ? parameter : Binding.DoNothing;
}
