/*
 * User control that lists error or warning items and exposes them and its display options as
 * dependency properties for binding. Setting IsErrors chooses the foreground brush: true looks up
 * the ErrorsForeground resource, false looks up WarningsForeground, and null clears the brush.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace FullConvert.Views;

public partial class ErrorsWarningsView : UserControl
{
    public ErrorsWarningsView()
    {
        InitializeComponent();
    }

    /// <summary>
    /// The default is null, and the change callback keeps ForegroundBrush in step with each new
    /// value.
    /// </summary>
    public static readonly DependencyProperty IsErrorsProperty =
        DependencyProperty.Register("IsErrors", typeof(bool?), typeof(ErrorsWarningsView),
            new PropertyMetadata(null, OnIsErrorsChanged));

    public static readonly DependencyProperty ItemsProperty =
        DependencyProperty.Register("Items", typeof(DynamicData.Binding.ObservableCollectionExtended<ViewModels.ObjectItemsViewModel>), typeof(ErrorsWarningsView));

    public static readonly DependencyProperty ShowBackProperty =
        DependencyProperty.Register("ShowBack", typeof(bool), typeof(ErrorsWarningsView));

    public static readonly DependencyProperty ForegroundBrushProperty =
        DependencyProperty.Register("ForegroundBrush", typeof(Brush), typeof(ErrorsWarningsView));

    public bool? IsErrors
    {
        get => GetValue(IsErrorsProperty) as bool?;
        set => SetValue(IsErrorsProperty, value);
    }

    private static void OnIsErrorsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var view = (ErrorsWarningsView)d;
        if (view.IsErrors.HasValue)
        {
            string key = view.IsErrors.Value ? "ErrorsForeground" : "WarningsForeground";
            // FindResource throws if the key cannot be found in the element tree or application
            // resources; the cast gives null if the resource is not a Brush.
            view.ForegroundBrush = view.FindResource(key) as Brush;
        }
        else
        {
            view.ForegroundBrush = null;
        }
    }

    public DynamicData.Binding.ObservableCollectionExtended<ViewModels.ObjectItemsViewModel> Items
    {
        // When no value is set, each read returns a new empty collection that is never stored, so
        // adding to it does not change the property.
        get => GetValue(ItemsProperty) as DynamicData.Binding.ObservableCollectionExtended<ViewModels.ObjectItemsViewModel> ?? new DynamicData.Binding.ObservableCollectionExtended<ViewModels.ObjectItemsViewModel>();
        set => SetValue(ItemsProperty, value);
    }

    public Brush ForegroundBrush
    {
        get => GetValue(ForegroundBrushProperty) as Brush;
        set => SetValue(ForegroundBrushProperty, value);
    }

    public bool ShowBack
    {
        // An unset or null value reads as false.
        get => (GetValue(ShowBackProperty) as bool?) ?? false;
        set => SetValue(ShowBackProperty, value);
    }
}
