/*
 * Lets XAML attach a key or mouse gesture to a trigger's actions. The behaviour makes itself the
 * InputBinding's command, and once the element loads it adds the binding to the nearest Window, so
 * the gesture runs InvokeActions anywhere in that window.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using Microsoft.Xaml.Behaviors;

namespace App.Controls;

public sealed class AddCommandInputBinding : TriggerBase<FrameworkElement>, ICommand
{
  public AddCommandInputBinding()
  {
  }

  public static readonly DependencyProperty InputBindingProperty = DependencyProperty.Register(
    nameof(InputBinding), typeof(InputBinding),
    typeof(AddCommandInputBinding), new UIPropertyMetadata(null));

  public InputBinding InputBinding
  {
    get => (InputBinding)GetValue(InputBindingProperty);
    set => SetValue(InputBindingProperty, value);
  }

  public event EventHandler? CanExecuteChanged = delegate
  {
  };

  /// <summary>
  /// Always true, so the gesture is never disabled.
  /// </summary>
  public bool CanExecute(object? parameter) => true;

  public void Execute(object? parameter) => InvokeActions(parameter);

  protected override void OnAttached()
  {
    // The InputBinding must already be set when the behaviour attaches, because this check runs
    // only here.
    if (InputBinding != null && AssociatedObject != null)
    {
      InputBinding.Command = this;
      AssociatedObject.Loaded += delegate { FindWindow(AssociatedObject)?.InputBindings.Add(InputBinding); };
    }

    base.OnAttached();
  }

  /// <summary>
  /// Climbs Parent links rather than the visual tree; if that chain never reaches a Window the
  /// result is null and the gesture is not added.
  /// </summary>
  private static Window? FindWindow(FrameworkElement frameworkElement) => frameworkElement switch
  {
    Window w => w,
    _ when frameworkElement.Parent is FrameworkElement fe => FindWindow(fe),
    _ => null
  };
}
