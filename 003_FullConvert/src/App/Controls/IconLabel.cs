/*
 * A label whose Icon name is mirrored into IconText, the FontAwesome markup for that name,
 * whenever Icon changes.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
    public class IconLabel :
        System.Windows.Controls.Label
    {
        public IconLabel()
        {
        }

        public static readonly DependencyProperty IconProperty = DependencyProperty.Register("Icon",
            typeof(string), typeof(IconLabel), new PropertyMetadata(OnIconChanged));
        public string Icon
        {
            get { return GetValue(IconProperty) as string; }
            set { SetValue(IconProperty, value); }
        }

        public static readonly DependencyProperty IconTextProperty = DependencyProperty.Register("IconText",
            typeof(string), typeof(IconLabel));

        public string IconText
        {
            get { return GetValue(IconTextProperty) as string; }
            set { SetValue(IconTextProperty, value); }
        }

        /// <summary>
        /// Fires for every change source; it writes only IconText, so Icon keeps whatever binding
        /// or style supplied its value.
        /// </summary>
        private static void OnIconChanged(DependencyObject sender, DependencyPropertyChangedEventArgs ev)
        {
            sender.SetValue(IconTextProperty, Util.FontAwesome.Xaml((string)ev.NewValue));
        }

        /// <summary>
        /// Public so code can set both properties in one call on any dependency object; for
        /// example, Icon "home" makes IconText equal to FontAwesome.Xaml("home").
        /// </summary>
        public static void SetIcon(DependencyObject instance, string val)
        {
            instance.SetValue(IconProperty, val);
            instance.SetValue(IconTextProperty, Util.FontAwesome.Xaml(val));
        }

        public static string GetIcon(DependencyObject instance)
        {
            return (string)instance.GetValue(IconProperty);
        }
    }
}
