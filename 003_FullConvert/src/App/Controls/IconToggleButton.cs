/*
 * A toggle button carrying an icon name, popup text and two brushes whose colors follow IsEnabled.
 * UpdateColors runs once in the constructor and again on every IsEnabledChanged, so IconColor and
 * TextColor always match the current enabled state; GetIconXaml turns the icon name into markup
 * through FontAwesome.Xaml.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using Util;

namespace App.Controls
{
    public sealed class IconToggleButton :
        ToggleButton
    {
        public IconToggleButton()
        {
            this.UpdateColors();
            // The constructor call covers the initial state; this handler covers later changes,
            // including those that come from a parent being disabled.
            this.IsEnabledChanged += this.OnIsEnabledChanged;
        }

        public static readonly DependencyProperty IconProperty = DependencyProperty.Register("Icon",
            typeof(string), typeof(IconToggleButton));
        public string Icon
        {
            get { return GetValue(IconProperty) as string; }
            set { SetValue(IconProperty, value); }
        }

        public static readonly DependencyProperty PopupProperty = DependencyProperty.Register("Popup",
            typeof(string), typeof(IconToggleButton));
        public string Popup
        {
            get { return GetValue(PopupProperty) as string; }
            set { SetValue(PopupProperty, value); }
        }

        public static readonly DependencyProperty IconColorProperty = DependencyProperty.Register("IconColor",
            typeof(SolidColorBrush), typeof(IconToggleButton));
        public SolidColorBrush IconColor
        {
            get { return GetValue(IconColorProperty) as SolidColorBrush; }
            set { SetValue(IconColorProperty, value); }
        }

        public static readonly DependencyProperty TextColorProperty = DependencyProperty.Register("TextColor",
            typeof(SolidColorBrush), typeof(IconToggleButton));
        public SolidColorBrush TextColor
        {
            get { return GetValue(TextColorProperty) as SolidColorBrush; }
            set { SetValue(TextColorProperty, value); }
        }

        private void OnIsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            this.UpdateColors();
        }

        private void UpdateColors()
        {
            // Enabled gives a DodgerBlue icon and DarkSlateBlue text, and disabled gives Gray for
            // both. These are local values, so they take precedence over IconColor and TextColor
            // values set by a style.
            this.IconColor = this.IsEnabled ? Brushes.DodgerBlue : Brushes.Gray;
            this.TextColor = this.IsEnabled ? Brushes.DarkSlateBlue : Brushes.Gray;
        }

        public string GetIconXaml()
        {
            return FontAwesome.Xaml(this.Icon);
        }
    }
}
