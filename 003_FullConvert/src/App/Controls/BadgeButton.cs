/*
 * A left-aligned button that shows an upgrade badge label and opens an upgrade page when clicked.
 * Its visibility comes from VisibilityOverride, application state and the badge value, and is
 * recomputed when the application state raises a change for experience or free. The badge text is
 * written into a template part, so a badge set before the template exists is applied again from
 * OnApplyTemplate.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Util;
using Util.Extensions;

namespace App.Controls
{
    public sealed class BadgeButton : System.Windows.Controls.Button
    {
        /// <summary>
        /// Template part PART_reqBadge; null until OnApplyTemplate runs.
        /// </summary>
        private TextBlock badgeText;

        public BadgeButton()
        {
            // Runs before the second constructor assigns Badge; assigning Badge reruns it.
            this.UpdateVisibility();
            this.HorizontalAlignment = System.Windows.HorizontalAlignment.Left;
            this.Margin = new Thickness(10, 0, 0, 0);
            AppState.AddPropertyChanged(this.OnAppStatePropertyChanged);
            this.Click += OnClick;
        }

        public BadgeButton(BadgeType? val)
            : this()
        {
            this.Badge = val;
        }

        public static readonly DependencyProperty BadgeProperty = DependencyProperty.Register("Badge",
            typeof(BadgeType?), typeof(BadgeButton), new PropertyMetadata(OnBadgeChanged));
        public BadgeType? Badge
        {
            get { return (BadgeType?)GetValue(BadgeProperty); }
            set { SetValue(BadgeProperty, value); }
        }

        private static void OnBadgeChanged(DependencyObject sender, DependencyPropertyChangedEventArgs ev)
        {
            ((BadgeButton)sender).UpdateVisibility();
            ApplyBadge((BadgeButton)sender, (BadgeType?)ev.NewValue);
        }

        private static void ApplyBadge(BadgeButton sender, BadgeType? val)
        {
            // A null badge hides the button outright; nothing in this method makes it visible
            // again.
            if (val == null)
            {
                sender.Visibility = Visibility.Hidden;

                return;
            }

            // badgeText is null before the template is applied, so only the later call from
            // OnApplyTemplate fills the label.
            if (sender.badgeText is TextBlock badge)
            {
                sender.Height = 15;
                badge.Text = val.Description();
                badge.Padding = new Thickness(5, 0, 5, 0);
            }
        }

        public static readonly DependencyProperty VisibilityOverrideProperty = DependencyProperty.Register("VisibilityOverride",
            typeof(Visibility), typeof(BadgeButton), new PropertyMetadata(OnVisibilityOverrideChanged));
        public Visibility VisibilityOverride
        {
            get { return (Visibility)GetValue(VisibilityOverrideProperty); }
            set { SetValue(VisibilityOverrideProperty, value); }
        }

        private static void OnVisibilityOverrideChanged(DependencyObject sender, DependencyPropertyChangedEventArgs ev)
        {
            BadgeButton instance = (BadgeButton)sender;
            Visibility override_val = (Visibility)ev.NewValue;

            // Only a non-Visible override is applied at once; switching back to Visible takes
            // effect the next time UpdateVisibility runs.
            if (override_val != Visibility.Visible)
            {
                instance.Visibility = override_val;
            }
        }

        private void UpdateVisibility()
        {
            // Visible requires the override to be Visible, which is its default as the enum's zero
            // value, and at least one of: the app is running, it is premium, or the badge is Free;
            // otherwise the button is Hidden.
            this.Visibility = this.VisibilityOverride == Visibility.Visible && (AppState.IsRunning()
                || AppState.IsPremium() || this.Badge is BadgeType.Free)
                ? Visibility.Visible : Visibility.Hidden;
        }

        private void OnAppStatePropertyChanged(object sender, PropertyChangedEventArgs ev)
        {
            // Dispatcher.Invoke moves the update onto the control's thread, which WPF requires
            // before Visibility can be set.
            this.Dispatcher.Invoke(() =>
            {
                switch (ev.PropertyName)
                {
                    // the one flag AppState announces (SetIsRunning); the premium flag is read on each update
                    case "isRunning":
                        UpdateVisibility();
                        break;
                }
            });
        }

        private static void OnClick(object sender, RoutedEventArgs ev)
        {
            UpdateHelper.OpenVersionPage();
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            this.badgeText = (TextBlock)this.GetTemplateChild("PART_reqBadge");
            ApplyBadge(this, this.Badge);
        }
    }
}
