/*
 * Supplies WPF building blocks: two button types with icon, image, text and description properties
 * for their templates, and a toggle button that recolors itself when it is enabled or disabled.
 * Several value converters map null, bool, string, int and long values to Visibility. A markup
 * extension turns an enum type into an array of value and description items, an attached property
 * moves keyboard focus once an element loads, and a behavior trigger turns a key gesture into
 * action invocation. The buttons keep HasDescription in step with Description through
 * property-changed callbacks and EndInit, so templates can bind to the flag.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using Util.Extensions;
namespace App.Widgets
{
    public sealed class IconToggleButton : ToggleButton
    {

        /// <summary>
        /// Colors are set here so a new button matches its enabled state before any
        /// IsEnabledChanged event, and the handler then reapplies them on every change. Because
        /// these are local values, an IconColor or TextColor set in markup holds only until the
        /// next enabled-state change.
        /// </summary>
        public IconToggleButton()
        {
            UpdateColors();

            this.IsEnabledChanged += OnIsEnabledChanged;
        }

        public static readonly DependencyProperty IconProperty = DependencyProperty.Register(jd.eea(1724024238), typeof(string), typeof(IconToggleButton));
        public string Icon
        {
            get { return GetValue(IconProperty) as string; }
            set { SetValue(IconProperty, value); }
        }

        public static readonly DependencyProperty PopupProperty = DependencyProperty.Register(jd.eea(1724029657), typeof(string), typeof(IconToggleButton));
        public string Popup
        {
            get { return GetValue(PopupProperty) as string; }
            set { SetValue(PopupProperty, value); }
        }

        public static readonly DependencyProperty IconColorProperty = DependencyProperty.Register(jd.eea(1724029677), typeof(SolidColorBrush), typeof(IconToggleButton));
        public SolidColorBrush IconColor
        {
            get { return GetValue(IconColorProperty) as SolidColorBrush; }
            set { SetValue(IconColorProperty, value); }
        }

        public static readonly DependencyProperty TextColorProperty = DependencyProperty.Register(jd.eea(1724029693), typeof(SolidColorBrush), typeof(IconToggleButton));
        public SolidColorBrush TextColor
        {
            get { return GetValue(TextColorProperty) as SolidColorBrush; }
            set { SetValue(TextColorProperty, value); }
        }

        void OnIsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            UpdateColors();
        }

        void UpdateColors()
        {
            IconColor = IsEnabled ? Brushes.DodgerBlue : Brushes.Gray;
            TextColor = IsEnabled ? Brushes.DarkSlateBlue : Brushes.Gray;
        }

        /// <summary>
        /// Reads Icon on each call and hands it to Util.FontAwesome.Xaml, so nothing is cached and
        /// a null Icon is passed on as is.
        /// </summary>
        public string GetIconGlyph()
        {
            return Util.FontAwesome.Xaml(Icon);
        }

    }

    [ValueConversion(typeof(object), typeof(Visibility))]
    public sealed class NullToVisibilityConverter : IValueConverter
    {

        public NullToVisibilityConverter()
        {
        }

        /// <summary>
        /// Only a null reference collapses the element. An empty string, zero or false still yields
        /// Visible, because the test is for null and nothing else.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value != null ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }

    public sealed class IconButton : Button
    {
        /// <summary>
        /// IsTransparent starts true here. Markup that sets it false is applied after this
        /// constructor, and EndInit then sees the final value.
        /// </summary>
        public IconButton()
        {
            IsTransparent = true;
        }

        public static readonly DependencyProperty IconTextProperty = DependencyProperty.Register(jd.eea(1724029931), typeof(string), typeof(IconButton));

        /// <summary>
        /// Kept private, so outside code sets it through AwesomeIcon or SetIcon, and its change
        /// callback keeps IconText derived from it.
        /// </summary>
        private static readonly DependencyProperty AwesomeIconProperty = DependencyProperty.Register(jd.eea(1724029698), typeof(string), typeof(IconButton), new PropertyMetadata(OnAwesomeIconChanged));

        public static readonly DependencyProperty ImageProperty = DependencyProperty.Register(jd.eea(1724029584), typeof(DrawingImage), typeof(IconButton));

        public static readonly DependencyProperty IsTransparentProperty = DependencyProperty.Register(jd.eea(1724029604), typeof(bool), typeof(IconButton));

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(jd.eea(1724029709), typeof(string), typeof(IconButton));

        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register(jd.eea(1724038356), typeof(string), typeof(IconButton), new PropertyMetadata(OnDescriptionChanged));

        public static readonly DependencyProperty HasDescriptionProperty = DependencyProperty.Register(jd.eea(1724037236), typeof(bool), typeof(IconButton));

        /// <summary>
        /// Runs once markup has set every property, so HasDescription and the background reflect
        /// the final Description and IsTransparent. FindResource searches upward through resource
        /// scopes and throws when the key is absent, so a non-transparent button needs that brush
        /// in scope.
        /// </summary>
        public override void EndInit()
        {
            base.EndInit();

            HasDescription = Description.HasContent();

            if (!IsTransparent)
                Background = (Brush)FindResource(jd.eea(1724029616));
        }

        public string AwesomeIcon
        {
            get { return GetValue(AwesomeIconProperty) as string; }
            // SetValue has already fired OnAwesomeIconChanged before the next line runs, so the
            // IconText written here is the value that remains; a null icon ends with a null
            // IconText.
            set
            {
                SetValue(AwesomeIconProperty, value);
                IconText = value != null ? Util.FontAwesome.Xaml(value) : null;
            }
        }

        public string IconText
        {
            get { return GetValue(IconTextProperty) as string; }
            set { SetValue(IconTextProperty, value); }
        }

        /// <summary>
        /// Fires for every change to AwesomeIcon, whether it comes from the wrapper, SetIcon or a
        /// binding. SetIcon stores the same value again, which WPF does not report as a change, so
        /// the callback does not recurse.
        /// </summary>
        static void OnAwesomeIconChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            SetIcon(d, (string)e.NewValue);
        }

        /// <summary>
        /// Writes the icon name and its converted text together, so IconText always follows the
        /// name given here, and a null name is passed on to Util.FontAwesome.Xaml.
        /// </summary>
        public static void SetIcon(DependencyObject element, string icon)
        {
            element.SetValue(AwesomeIconProperty, icon);
            element.SetValue(IconTextProperty, Util.FontAwesome.Xaml(icon));
        }

        public static string GetIcon(DependencyObject element)
        {
            return (string)element.GetValue(AwesomeIconProperty);
        }

        public DrawingImage Image
        {
            get { return GetValue(ImageProperty) as DrawingImage; }
            set { SetValue(ImageProperty, value); }
        }

        public bool IsTransparent
        {
            get { return (bool)GetValue(IsTransparentProperty); }
            set { SetValue(IsTransparentProperty, value); }
        }

        public string Text
        {
            get { return GetValue(TextProperty) as string; }
            set { SetValue(TextProperty, value); }
        }

        public string Description
        {
            get { return GetValue(DescriptionProperty) as string; }
            // SetValue first fires OnDescriptionChanged, and then this setter recomputes the flag
            // with IsNullOrEmpty. For writes through this wrapper, the IsNullOrEmpty result is the
            // one kept.
            set
            {
                SetValue(DescriptionProperty, value);
                HasDescription = !string.IsNullOrEmpty(value);
            }
        }

        /// <summary>
        /// Derived from Description by the setter, the change callback and EndInit, so a value
        /// written here directly is replaced on the next Description change.
        /// </summary>
        public bool HasDescription
        {
            get { return (bool)GetValue(HasDescriptionProperty); }
            set { SetValue(HasDescriptionProperty, value); }
        }

        /// <summary>
        /// Covers writes that bypass the CLR wrapper, such as bindings and styles, which go
        /// straight to the dependency property system.
        /// </summary>
        static void OnDescriptionChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            d.SetValue(HasDescriptionProperty, ((string)d.GetValue(DescriptionProperty)).HasContent());
        }

    }

    [ValueConversion(typeof(bool), typeof(Visibility))]
    public sealed class FalseToVisibilityConverter : IValueConverter
    {

        public FalseToVisibilityConverter()
        {
        }

        /// <summary>
        /// Inverts a bool, so true collapses and false shows. The value must be a boxed bool; null
        /// or any other type makes the unboxing cast throw.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return (bool)value ? Visibility.Collapsed : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return null;
        }

    }

    [ValueConversion(typeof(int), typeof(Visibility))]
    public sealed class IntEqualsToVisibilityConverter : IValueConverter
    {

        public IntEqualsToVisibilityConverter()
        {
        }

        /// <summary>
        /// Without a parameter the element hides only for zero, and with one it shows only on an
        /// exact match. Example: value 3 with parameter "3" gives Convert.ToInt32("3") = 3 and
        /// Visible, while value 0 with no parameter gives Collapsed. A value that is not a boxed
        /// int becomes null through as int?, which never equals a number, so it shows in the first
        /// case and hides in the second.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (parameter == null)
                return (value as int?) == 0 ? Visibility.Collapsed : Visibility.Visible;
            else
                return (value as int?) == System.Convert.ToInt32(parameter) ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }

    public sealed class EnumValuesExtension : MarkupExtension
    {
        private Type enumType;

        /// <summary>
        /// Requires a non-null type. SetEnumType then checks that the type, or the type inside
        /// Nullable&lt;T&gt;, is an enum, and throws ArgumentException otherwise.
        /// </summary>
        public EnumValuesExtension(Type type)
        {
            SetEnumType(type ?? throw new ArgumentNullException(jd.eea(1724006131)));
        }

        public Type GetEnumType() { return enumType; }

        void SetEnumType(Type type)
        {
            // Returns early when the same type is set again, which skips validation.
            if (enumType == type)
                return;

            // Unwraps Nullable<T> so that a nullable enum passes the IsEnum check, and the
            // stored type is the underlying enum.
            var underlyingType = Nullable.GetUnderlyingType(type) ?? type;

            if (!underlyingType.IsEnum)
                throw new ArgumentException(jd.eea(1724005896));

            enumType = underlyingType;
        }

        /// <summary>
        /// Builds a fresh array on each evaluation, with one EnumValueItem per value in the order
        /// Enum.GetValues returns them. Each item pairs the boxed value with the text from the
        /// Description extension.
        /// </summary>
        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            var values = Enum.GetValues(GetEnumType());
            var items = new List<EnumValueItem>();
            foreach (Enum value in values)
            {
                var item = new EnumValueItem
                {
                    Value = value,
                    Description = value.Description()
                };

                items.Add(item);
            }

            return items.ToArray();
        }

        public sealed class EnumValueItem
        {
            private string description;

            public string Description
            {
                get => description;
                set => description = value;
            }

            private object value;

            public object Value
            {
                get => value;
                set => this.value = value;
            }

            /// <summary>
            /// Controls that show items without a template or DisplayMemberPath call ToString, so
            /// they display Description.
            /// </summary>
            public override string ToString()
            {
                return Description;
            }
        }

    }

    public static class FocusOnLoadBehavior
    {

        static FocusOnLoadBehavior()
        {
            OnProperty = DependencyProperty.RegisterAttached(jd.eea(1724053172), typeof(FrameworkElement), typeof(FocusOnLoadBehavior), new PropertyMetadata(OnTargetChanged));
        }

        public static readonly DependencyProperty OnProperty;

        public static void SetOn(UIElement element, FrameworkElement target)
        {
            element.SetValue(OnProperty, target);
        }

        public static FrameworkElement GetOn(UIElement element)
        {
            return element.GetValue(OnProperty) as FrameworkElement;
        }

        /// <summary>
        /// Runs when On changes. For a non-null target it adds a Loaded handler that calls
        /// Keyboard.Focus on that target, so focus moves each time the element loads. The cast
        /// requires the owner to be a FrameworkElement.
        /// </summary>
        static void OnTargetChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var element = (FrameworkElement)d;
            var target = GetOn(element);
            if (target != null)
            {
                element.Loaded += (sender, args) => Keyboard.Focus(target);
            }
        }

    }

    [ValueConversion(typeof(string), typeof(Visibility))]
    public sealed class StringToVisibilityConverter : IValueConverter
    {

        public StringToVisibilityConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A value that is not a string becomes null through the as cast before reaching the
            // IsNullOrWhiteSpace extension. The element collapses when that check succeeds and
            // shows otherwise.
            return (value as string).IsNullOrWhiteSpace() ? Visibility.Collapsed : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }

    /// <summary>
    /// Serves as the command of its own InputBinding. When the gesture fires, Execute runs, and
    /// Execute invokes the trigger's actions with the gesture's command parameter.
    /// </summary>
    public sealed class InputBindingTrigger : Microsoft.Xaml.Behaviors.TriggerBase<FrameworkElement>, ICommand
    {
        public InputBindingTrigger()
        {
        }

        public static readonly DependencyProperty InputBindingProperty = DependencyProperty.Register(jd.eea(1723992310), typeof(InputBinding), typeof(InputBindingTrigger), new UIPropertyMetadata(null));
        public InputBinding InputBinding
        {
            get { return (InputBinding)GetValue(InputBindingProperty); }
            set { SetValue(InputBindingProperty, value); }
        }

        public event EventHandler CanExecuteChanged = delegate { };

        /// <summary>
        /// Always returns true, so the gesture is always accepted.
        /// </summary>
        public bool CanExecute(object parameter)
        {
            return true;
        }

        /// <summary>
        /// Walks the logical Parent chain up to the first Window. An element outside a window, or
        /// one whose chain ends at a null parent or a parent that is not a FrameworkElement, yields
        /// null.
        /// </summary>
        static Window FindWindow(FrameworkElement element)
        {
            return (element is Window window) ? window : (element.Parent is FrameworkElement parent ? FindWindow(parent) : null);
        }

        public void Execute(object parameter)
        {
            InvokeActions(parameter);
        }

        /// <summary>
        /// InputBinding must already be set when the trigger attaches, because it is read only
        /// here. The binding is added to the window's InputBindings on Loaded, once the element is
        /// in the tree, so the gesture works wherever focus sits in that window; if no window is
        /// found, the binding is not added.
        /// </summary>
        protected override void OnAttached()
        {
            if (InputBinding != null && AssociatedObject != null)
            {
                InputBinding.Command = this;

                void OnAssociatedObjectLoaded(object sender, RoutedEventArgs e)
                {
                    (FindWindow(AssociatedObject) as UIElement)?.InputBindings.Add(InputBinding);
                }

                AssociatedObject.Loaded += OnAssociatedObjectLoaded;
            }

            base.OnAttached();
        }
    }

    [ValueConversion(typeof(long), typeof(Visibility))]
    public sealed class LongGreaterThanToVisibilityConverter : IValueConverter
    {

        public LongGreaterThanToVisibilityConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Convert.ToInt64 turns a null parameter into 0, so the default test is value > 0.
            // Example: value 5L with parameter "3" gives 5 > 3 and Visible. A null value, or a
            // boxed int, which is not a long, becomes null through as long?, and the lifted
            // comparison is false, so the result is Collapsed.
            return (value as long?) > System.Convert.ToInt64(parameter) ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }

    [ValueConversion(typeof(long), typeof(Visibility))]
    public sealed class LongEqualsToVisibilityConverter : IValueConverter
    {

        public LongEqualsToVisibilityConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Follows the same rules as the int version, but for longs: without a parameter only
            // 0L hides, and with one only an exact match shows. A boxed int is not a long?, so it
            // becomes null and counts as non-zero when there is no parameter.
            if (parameter == null)
                return (value as long?) == 0L ? Visibility.Collapsed : Visibility.Visible;
            else
                return (value as long?) == System.Convert.ToInt64(parameter) ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }

    /// <summary>
    /// Button with image, text and description properties for its template. Unlike IconButton it
    /// has no icon or transparency handling and leaves Background alone.
    /// </summary>
    public sealed class ImageTextButton : Button
    {
        public ImageTextButton()
        {
        }

        public static readonly DependencyProperty ImageProperty = DependencyProperty.Register(jd.eea(1724029584), typeof(DrawingImage), typeof(ImageTextButton));

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(jd.eea(1724029709), typeof(string), typeof(ImageTextButton));

        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register(jd.eea(1724038356), typeof(string), typeof(ImageTextButton), new PropertyMetadata(OnDescriptionChanged));

        public static readonly DependencyProperty HasDescriptionProperty = DependencyProperty.Register(jd.eea(1724037236), typeof(bool), typeof(ImageTextButton));

        /// <summary>
        /// Recomputes the flag once markup initialization ends, so it matches the final
        /// Description.
        /// </summary>
        public override void EndInit()
        {
            base.EndInit();

            HasDescription = !string.IsNullOrEmpty(Description);
        }

        public DrawingImage Image
        {
            get { return GetValue(ImageProperty) as DrawingImage; }
            set { SetValue(ImageProperty, value); }
        }

        public string Text
        {
            get { return GetValue(TextProperty) as string; }
            set { SetValue(TextProperty, value); }
        }

        public string Description
        {
            get { return GetValue(DescriptionProperty) as string; }
            set
            {
                SetValue(DescriptionProperty, value);
                HasDescription = !string.IsNullOrEmpty(value);
            }
        }

        public bool HasDescription
        {
            get { return (bool)GetValue(HasDescriptionProperty); }
            set { SetValue(HasDescriptionProperty, value); }
        }

        /// <summary>
        /// Keeps the flag in step for writes that skip the CLR wrapper, such as bindings; both
        /// empty and null give false.
        /// </summary>
        static void OnDescriptionChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            d.SetValue(HasDescriptionProperty, !string.IsNullOrEmpty((string)d.GetValue(DescriptionProperty)));
        }
    }
}
