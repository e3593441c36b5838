/*
 * An attached property whose value names the element that should get keyboard focus. Setting it on
 * a control hooks that control's Loaded event so the named element is focused.
 */
using System.Windows;
using System.Windows.Input;

namespace App.Controls;

public static class FocusOnLoad
{
  public static readonly DependencyProperty FocusOnProperty = DependencyProperty.RegisterAttached(
    StringResources.GetString(-1029263834), typeof(FrameworkElement), typeof(FocusOnLoad),
    new PropertyMetadata(IsFocusedChanged));

  public static void SetOn(UIElement element, FrameworkElement value) => element.SetValue(FocusOnProperty, value);

  public static FrameworkElement GetOn(UIElement element) => (FrameworkElement)element.GetValue(FocusOnProperty);

  private static void IsFocusedChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
  {
    var control = (FrameworkElement)d;
    var on = GetOn(control);
    if (on != null)
    {
      // Every change of the property adds one more Loaded handler, and focus moves each time the
      // control loads.
      control.Loaded += delegate { _ = Keyboard.Focus(on); };
    }
  }
}
