/*
 * A button that shows a drawing image, a caption and an optional description, and keeps
 * HasDescription true exactly when Description is non-empty. The flag is updated in three places.
 * The property-changed callback covers bindings and styles that bypass the CLR setter, the setter
 * updates it directly, and EndInit recomputes it after XAML initialization finishes.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace App.Controls;

public sealed class ImageButton2 : Button
{
  public ImageButton2()
  {
  }

  public static readonly DependencyProperty ImageProperty = DependencyProperty.Register(
    nameof(Image), typeof(DrawingImage), typeof(ImageButton2));

  public static readonly DependencyProperty TextProperty = DependencyProperty.Register(nameof(Text), typeof(string),
    typeof(ImageButton2));

  public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register(
    nameof(Description),
    typeof(string), typeof(ImageButton2), new PropertyMetadata(DescriptionChangedCallback));

  public static readonly DependencyProperty HasDescriptionProperty = DependencyProperty.Register(
    nameof(HasDescription),
    typeof(bool), typeof(ImageButton2));

  public override void EndInit()
  {
    base.EndInit();
    // Recomputes once every XAML attribute is applied; a Description of "Export" gives true, and a
    // null or empty one gives false.
    HasDescription = !string.IsNullOrEmpty(Description);
  }

  public DrawingImage? Image
  {
    get => GetValue(ImageProperty) as DrawingImage;
    set => SetValue(ImageProperty, value);
  }

  public string? Text
  {
    get => GetValue(TextProperty) as string;
    set => SetValue(TextProperty, value);
  }

  public string? Description
  {
    get => GetValue(DescriptionProperty) as string;
    set
    {
      SetValue(DescriptionProperty, value);
      HasDescription = !string.IsNullOrEmpty(value);
    }
  }

  public bool HasDescription
  {
    get => (bool)GetValue(HasDescriptionProperty);
    set => SetValue(HasDescriptionProperty, value);
  }

  private static void DescriptionChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e) =>
    d.SetValue(HasDescriptionProperty, !string.IsNullOrEmpty((string)d.GetValue(DescriptionProperty)));
}
