/*
 * A label that holds an icon name in a dependency property, read and written through GetIconText
 * and SetIconText. IconGlyph passes that name through FontAwesome.Xaml on every read.
 */
using System.Windows;
using System.Windows.Controls;

using Util;

namespace App.Controls;

public sealed class IconLabel2 : Label
{
  public IconLabel2()
  {
  }

  public static readonly DependencyProperty TextProperty = DependencyProperty.Register(
    StringResources.GetString(-1029258366), typeof(string), typeof(IconLabel2));

  public string? GetIconText() => GetValue(TextProperty) as string;

  public void SetIconText(string? text) => SetValue(TextProperty, text);

  public string IconGlyph => FontAwesome.Xaml(GetIconText());
}
