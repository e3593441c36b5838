/*
 * A toggle button that holds an icon name and a caption as dependency properties. GetIconGlyph
 * turns the icon name into display text through FontAwesome.Xaml.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

using Util;

namespace App.Controls;

public sealed class IconToggleButton2 : ToggleButton
{
  public IconToggleButton2()
  {
  }

  public static readonly DependencyProperty IconProperty = DependencyProperty.Register(
    StringResources.GetString(-1029251780), typeof(string), typeof(IconToggleButton2));

  public static readonly DependencyProperty TextProperty = DependencyProperty.Register(
    StringResources.GetString(-1029258337), typeof(string), typeof(IconToggleButton2));

  public string? Icon
  {
    get => GetValue(IconProperty) as string;
    set => SetValue(IconProperty, value);
  }

  public string? Text
  {
    get => GetValue(TextProperty) as string;
    set => SetValue(TextProperty, value);
  }

  /// <summary>
  /// Returns null when no icon is set instead of passing null on to FontAwesome.Xaml.
  /// </summary>
  public string? GetIconGlyph() => Icon == null ? null : FontAwesome.Xaml(Icon);
}
