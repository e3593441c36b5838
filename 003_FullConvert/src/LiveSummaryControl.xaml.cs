/*
 * Draws a half-transparent copy of some content over a control, sized to cover it exactly and
 * shown or hidden by a boolean in that control's data context.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

internal sealed class ControlAdorner : Adorner
{
    private readonly ContentPresenter _child;

    public ControlAdorner(UIElement adornedElement, object flash)
        : base(adornedElement)
    {
        // Lets mouse clicks fall through the overlay to the control underneath.
        IsHitTestVisible = false;

        _child = new ContentPresenter
        {
            Content = flash,
            Opacity = 0.5,
            Margin = new Thickness(0, 0, 0, 0)
        };
        AddVisualChild(_child);

        // This ensures that the flash is bound to the correct cell/listViewItem
        var bind = new System.Windows.Data.Binding(nameof(DataContext))
        {
            Source = adornedElement,
            Converter = new BooleanToVisibilityConverter()
        };
        // The overlay is visible only when the adorned element's DataContext is true; null or any
        // non-boolean value collapses it.
        SetBinding(VisibilityProperty, bind);
    }

    protected override int VisualChildrenCount => 1;

    private Control AdornedControl => (Control)AdornedElement;

    protected override System.Windows.Media.Visual GetVisualChild(int index)
    {
        return _child;
    }

    protected override Size MeasureOverride(Size constraint)
    {
        // Ignores the constraint and sizes both the child and the overlay to the adorned control's
        // rendered size, so the overlay tracks the control.
        _child.Measure(AdornedControl.RenderSize);
        return AdornedControl.RenderSize;
    }

    protected override Size ArrangeOverride(Size finalSize)
    {
        _child.Arrange(new Rect(finalSize));
        return finalSize;
    }
}
