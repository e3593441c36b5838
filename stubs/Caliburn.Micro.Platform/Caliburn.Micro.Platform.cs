// Stand-in for Caliburn.Micro's WPF platform (BootstrapperBase, IWindowManager, WindowManager), which no
// registry serves for this framework; Caliburn.Micro.Core, which is served, gives SimpleContainer,
// EventAggregator and IoC. It holds only the members that 003_FullConvert's bootstrapper
// (src/App/Controls/App.xaml.cs) calls, written from those calls: the bootstrapper hooks the
// application's Startup, Initialize runs Configure and points IoC at the overrides, and
// DisplayRootViewForAsync resolves the root view model and shows its view in a window. A view is found by
// name: "XxxViewModel" in namespace "N.ViewModels" becomes "N.Views.XxxView" in the same assembly, and
// the view's InitializeComponent is called, as its parameterless constructor may not call it.
// ViewModelBinder applies the name conventions the views rely on: a ContentControl named after a
// property shows that property's model through its located view (unless its View.Model is bound), a
// button named after a method calls it, and a TextBlock, TextBox or ToggleButton named after a property
// binds to it. View.Model shows a model through its located, bound view in a ContentControl, also where
// no binder runs (a view built in code).
// Message.Attach (short form) calls a named method of the element's DataContext on click, for elements the binder
// does not reach (nested controls, data templates, windows opened directly).
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;

namespace Caliburn.Micro;

public interface IWindowManager
{
    Task ShowWindowAsync(object rootModel, object context = null, IDictionary<string, object> settings = null);
}

public class WindowManager : IWindowManager
{
    public Task ShowWindowAsync(object rootModel, object context = null, IDictionary<string, object> settings = null)
    {
        var view = LocateViewForModel(rootModel);
        var window = view as Window ?? new Window { Content = view, SizeToContent = SizeToContent.WidthAndHeight };
        if (Application.Current != null && Application.Current.MainWindow == null)
        {
            Application.Current.MainWindow = window;
        }
        window.Show();
        return Task.CompletedTask;
    }

    /// <summary>Creates the view whose type name is the model's with "ViewModel" turned into "View".</summary>
    public static UIElement LocateViewForModel(object model)
    {
        var modelType = model.GetType();
        var viewName = modelType.FullName!.Replace(".ViewModels.", ".Views.").Replace("ViewModel", "View");
        var viewType = modelType.Assembly.GetType(viewName);
        if (viewType == null)
        {
            return new System.Windows.Controls.TextBlock { Text = "Cannot find view for " + modelType.FullName };
        }
        var view = (UIElement)Activator.CreateInstance(viewType)!;
        viewType.GetMethod("InitializeComponent", BindingFlags.Public | BindingFlags.Instance, Type.EmptyTypes)?.Invoke(view, null);
        if (view is FrameworkElement element)
        {
            ViewModelBinder.Bind(model, element);
        }
        return view;
    }
}

public static class ViewModelBinder
{
    /// <summary>Sets the view's DataContext to the model and joins the view's named elements to it by name.</summary>
    public static void Bind(object model, FrameworkElement view)
    {
        view.DataContext = model;
        var modelType = model.GetType();
        foreach (var field in view.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public))
        {
            if (field.GetValue(view) is not FrameworkElement element || string.IsNullOrEmpty(element.Name)) continue;
            var name = element.Name;
            var method = modelType.GetMethod(name, BindingFlags.Instance | BindingFlags.Public, Type.EmptyTypes);
            if (method != null && element is ButtonBase button)
            {
                button.Click += (_, _) => method.Invoke(model, null);
                continue;
            }
            if (modelType.GetProperty(name, BindingFlags.Instance | BindingFlags.Public) == null) continue;
            switch (element)
            {
                case ContentControl content when element is not ButtonBase && !BindingOperations.IsDataBound(content, View.ModelProperty):
                    BindingOperations.SetBinding(content, ContentControl.ContentProperty, new Binding(name) { Converter = ViewForModelConverter.Instance });
                    break;
                case ToggleButton toggle:
                    BindingOperations.SetBinding(toggle, ToggleButton.IsCheckedProperty, new Binding(name));
                    break;
                case TextBox textBox:
                    BindingOperations.SetBinding(textBox, TextBox.TextProperty, new Binding(name) { UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged });
                    break;
                case TextBlock textBlock:
                    BindingOperations.SetBinding(textBlock, TextBlock.TextProperty, new Binding(name) { Mode = BindingMode.OneWay });
                    break;
            }
        }
    }

    /// <summary>Turns a view model into its located, bound view; other values pass through.</summary>
    private sealed class ViewForModelConverter : IValueConverter
    {
        public static readonly ViewForModelConverter Instance = new();

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) =>
            value is null || value is UIElement || value is string || value.GetType().IsValueType ? value : WindowManager.LocateViewForModel(value);

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) =>
            throw new NotSupportedException();
    }
}

public abstract class BootstrapperBase
{
    private readonly bool useApplication;
    private bool isInitialized;

    protected BootstrapperBase(bool useApplication = true)
    {
        this.useApplication = useApplication;
    }

    protected Application Application { get; private set; }

    /// <summary>Runs Configure once, points IoC at this bootstrapper and hooks the application's Startup.</summary>
    public void Initialize()
    {
        if (isInitialized) return;
        isInitialized = true;

        IoC.GetInstance = GetInstance;
        IoC.GetAllInstances = GetAllInstances;
        IoC.BuildUp = BuildUp;
        Configure();

        if (useApplication && Application.Current != null)
        {
            Application = Application.Current;
            Application.Startup += OnStartup;
            Application.Exit += OnExit;
        }
    }

    protected virtual void Configure() { }

    protected virtual object GetInstance(Type service, string key) =>
        service != null ? Activator.CreateInstance(service) : throw new InvalidOperationException("No service type given.");

    protected virtual IEnumerable<object> GetAllInstances(Type service) => [Activator.CreateInstance(service)];

    protected virtual void BuildUp(object instance) { }

    protected virtual void OnStartup(object sender, StartupEventArgs e) { }

    protected virtual void OnExit(object sender, EventArgs e) { }

    protected Task DisplayRootViewForAsync<TViewModel>(IDictionary<string, object> settings = null) =>
        DisplayRootViewForAsync(typeof(TViewModel), settings);

    protected Task DisplayRootViewForAsync(Type viewModelType, IDictionary<string, object> settings = null)
    {
        var windowManager = (IWindowManager)IoC.GetInstance(typeof(IWindowManager), null);
        return windowManager.ShowWindowAsync(IoC.GetInstance(viewModelType, null), null, settings);
    }
}

/// <summary>Caliburn's View.Model: the ContentControl it is set on shows the model's located, bound view.</summary>
public static class View
{
    public static readonly DependencyProperty ModelProperty = DependencyProperty.RegisterAttached(
        "Model", typeof(object), typeof(View), new PropertyMetadata(null, OnModelChanged));

    public static object GetModel(DependencyObject d) => d.GetValue(ModelProperty);

    public static void SetModel(DependencyObject d, object value) => d.SetValue(ModelProperty, value);

    private static void OnModelChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ContentControl)d).Content = e.NewValue == null ? null : WindowManager.LocateViewForModel(e.NewValue);
    }
}

/// <summary>
/// Caliburn's Message.Attach in its short form: a button or menu item whose Attach names a method
/// calls that parameterless method on its DataContext when clicked. It serves elements that the
/// view binder does not reach (nested controls, data templates, windows opened directly).
/// </summary>
public static class Message
{
    public static readonly DependencyProperty AttachProperty = DependencyProperty.RegisterAttached(
        "Attach", typeof(string), typeof(Message), new PropertyMetadata(null, OnAttachChanged));

    public static string GetAttach(DependencyObject d) => (string)d.GetValue(AttachProperty);

    public static void SetAttach(DependencyObject d, string value) => d.SetValue(AttachProperty, value);

    private static void OnAttachChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (e.OldValue != null) return;
        void Invoke(object sender, RoutedEventArgs _)
        {
            var target = ((FrameworkElement)sender).DataContext;
            target?.GetType().GetMethod(GetAttach((DependencyObject)sender), BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public, Type.EmptyTypes)?.Invoke(target, null);
        }
        switch (d)
        {
            case ButtonBase button:
                button.Click += Invoke;
                break;
            case MenuItem item:
                item.Click += Invoke;
                break;
        }
    }
}
