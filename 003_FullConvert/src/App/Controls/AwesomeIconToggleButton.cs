/*
 * A toggle button that holds an icon name, a caption and a description as dependency properties,
 * plus icon and text brushes that follow its enabled state. The constructor paints the starting
 * colours and subscribes to IsEnabledChanged, so both brushes switch between the active colours
 * and grey whenever the button is enabled or disabled. IconGlyph passes the icon name through
 * FontAwesome.Xaml for display.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

using Util;

namespace App.Controls;

public sealed class AwesomeIconToggleButton : ToggleButton
{
  public AwesomeIconToggleButton()
  {
    UpdateColors();
    IsEnabledChanged += OnIsEnabledChanged;
  }

  public static readonly DependencyProperty AwesomeIconProperty = DependencyProperty.Register(
    nameof(AwesomeIcon), typeof(string), typeof(AwesomeIconToggleButton));

  public static readonly DependencyProperty TextProperty = DependencyProperty.Register(nameof(Text), typeof(string),
    typeof(AwesomeIconToggleButton));

  public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register(
    nameof(Description),
    typeof(string), typeof(AwesomeIconToggleButton));

  public static readonly DependencyProperty IconColorProperty = DependencyProperty.Register(
    StringResources.GetString(-1029258625),
    typeof(SolidColorBrush), typeof(AwesomeIconToggleButton));

  public static readonly DependencyProperty TextColorProperty = DependencyProperty.Register(
    StringResources.GetString(-1029258641),
    typeof(SolidColorBrush), typeof(AwesomeIconToggleButton));

  private void OnIsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e) => UpdateColors();

  /// <summary>
  /// Writes local values, so a brush set in XAML is replaced the next time IsEnabled changes.
  /// </summary>
  private void UpdateColors()
  {
    IconColor = IsEnabled ? Brushes.DodgerBlue : Brushes.Gray;
    TextColor = IsEnabled ? Brushes.DarkSlateBlue : Brushes.Gray;
  }

  public string? AwesomeIcon
  {
    get => GetValue(AwesomeIconProperty) as string;
    set => SetValue(AwesomeIconProperty, value);
  }

  public string? Text
  {
    get => GetValue(TextProperty) as string;
    set => SetValue(TextProperty, value);
  }

  public string? Description
  {
    get => GetValue(DescriptionProperty) as string;
    set => SetValue(DescriptionProperty, value);
  }

  public SolidColorBrush? IconColor
  {
    get => GetValue(IconColorProperty) as SolidColorBrush;
    set => SetValue(IconColorProperty, value);
  }

  public SolidColorBrush? TextColor
  {
    get => GetValue(TextColorProperty) as SolidColorBrush;
    set => SetValue(TextColorProperty, value);
  }

  /// <summary>
  /// Computed on each read and not a dependency property, so bindings to it get no change notice
  /// when AwesomeIcon changes.
  /// </summary>
  public string IconGlyph => FontAwesome.Xaml(AwesomeIcon);
}
