/*
 * A button with text and a FontAwesome icon name whose markup is kept in IconText. Every change of
 * AwesomeIcon, whether from the property setter, XAML, a binding or the static SetIcon, ends in
 * the change callback, which recomputes IconText through FontAwesome.Xaml.
 */
using System.Windows;
using System.Windows.Controls;
using Util;

namespace App.Controls
{
    public sealed class AwesomeIconButton : System.Windows.Controls.Button
    {
        public AwesomeIconButton()
        {
        }

        public static readonly DependencyProperty IconTextProperty = DependencyProperty.Register("IconText",
            typeof(string), typeof(AwesomeIconButton));
        public string IconText
        {
            get { return GetValue(IconTextProperty) as string; }
            set { SetValue(IconTextProperty, value); }
        }

        public static readonly DependencyProperty AwesomeIconProperty = DependencyProperty.Register(nameof(AwesomeIcon),
            typeof(string), typeof(AwesomeIconButton), new PropertyMetadata(OnAwesomeIconChanged));
        public string AwesomeIcon
        {
            get { return GetValue(AwesomeIconProperty) as string; }
            set
            {
                SetValue(AwesomeIconProperty, value);
                // By this point the change callback has already computed the same IconText, so
                // this second write changes nothing.
                IconText = FontAwesome.Xaml(value);
            }
        }

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text",
            typeof(string), typeof(AwesomeIconButton));
        public string Text
        {
            get { return GetValue(TextProperty) as string; }
            set { SetValue(TextProperty, value); }
        }

        /// <summary>
        /// Covers changes that bypass the CLR setter, such as bindings and styles; it writes only
        /// IconText, so AwesomeIcon keeps whatever binding or style supplied its value.
        /// </summary>
        private static void OnAwesomeIconChanged(DependencyObject sender, DependencyPropertyChangedEventArgs ev)
        {
            sender.SetValue(IconTextProperty, FontAwesome.Xaml((string)ev.NewValue));
        }

        /// <summary>
        /// These static helpers let code set or read the icon on an instance held only as a
        /// DependencyObject.
        /// </summary>
        public static void SetIcon(DependencyObject instance, string val)
        {
            instance.SetValue(AwesomeIconProperty, val);
            instance.SetValue(IconTextProperty, Util.FontAwesome.Xaml(val));
        }

        public static string GetIcon(DependencyObject instance)
        {
            return (string)instance.GetValue(AwesomeIconProperty);
        }
    }
}
