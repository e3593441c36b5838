/*
 * Toggle button that shows one font icon when checked and another when unchecked, keeping the
 * chosen icon's markup in IconText. The constructor hooks Checked, Unchecked and Loaded, so the
 * markup is refreshed on every state change and once on load, and the two icon setters refresh it
 * as well.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace App.Controls
{
    public sealed class IconToggleButton3 : ToggleButton
    {
        public IconToggleButton3()
        {
            Checked += OnCheckedStateChanged;
            Unchecked += OnCheckedStateChanged;
            Loaded += OnCheckedStateChanged;
        }

        public static readonly DependencyProperty IconTextProperty =
            DependencyProperty.Register(
                "iconText",
                typeof(string),
                typeof(IconToggleButton3));

        public static readonly DependencyProperty AwesomeIconOnProperty =
            DependencyProperty.Register(
                "awesomeIconOn",
                typeof(string),
                typeof(IconToggleButton3));

        public static readonly DependencyProperty AwesomeIconOffProperty =
            DependencyProperty.Register(
                "awesomeIconOff",
                typeof(string),
                typeof(IconToggleButton3));

        void OnCheckedStateChanged(object sender, RoutedEventArgs e)
        {
            UpdateIconText();
        }

        private void UpdateIconText()
        {
            // An indeterminate state leaves the previous icon in place.
            if (IsChecked.HasValue == false)
                return;

            // For example, when checked the markup comes from AwesomeIconOn; when unchecked it
            // comes from AwesomeIconOff.
            IconText = Util.FontAwesome.Xaml(IsChecked.Value ? AwesomeIconOn : AwesomeIconOff);
        }

        public string AwesomeIconOn
        {
            get { return GetValue(AwesomeIconOnProperty) as string; }
            set
            {
                SetValue(AwesomeIconOnProperty, value);

                // Bindings and styles set the value without running this setter, leaving the
                // refresh to the Checked, Unchecked and Loaded handlers.
                UpdateIconText();
            }
        }

        public string AwesomeIconOff
        {
            get { return GetValue(AwesomeIconOffProperty) as string; }
            set
            {
                SetValue(AwesomeIconOffProperty, value);

                UpdateIconText();
            }
        }

        public string IconText
        {
            get { return GetValue(IconTextProperty) as string; }
            set { SetValue(IconTextProperty, value); }
        }
    }
}
