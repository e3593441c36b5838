/*
 * Attached properties that give a PasswordBox a bindable copy of its Password. BindPassword
 * switches syncing on or off, BoundPassword carries the text to and from the binding, and the
 * private UpdatingPassword flag marks writes that come from the box itself. Typing flows from
 * PasswordChanged into BoundPassword; a new BoundPassword from the source flows into Password only
 * while BindPassword is true.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
    public static class PasswordBoxHelper
    {
        /// <summary>
        /// Defaults to the empty string; changes that arrive while BindPassword is false are not
        /// pushed into the box.
        /// </summary>
        public static readonly DependencyProperty BoundPasswordProperty =
                DependencyProperty.RegisterAttached(
                "BoundPassword",
                typeof(string),
                typeof(PasswordBoxHelper),
                new PropertyMetadata(string.Empty, OnBoundPasswordChanged));

        public static readonly DependencyProperty BindPasswordProperty =
                DependencyProperty.RegisterAttached("BindPassword", typeof(bool),
                typeof(PasswordBoxHelper), new PropertyMetadata(false, OnBindPasswordChanged));

        private static readonly DependencyProperty UpdatingPasswordProperty =
                DependencyProperty.RegisterAttached("UpdatingPassword", typeof(bool),
                typeof(PasswordBoxHelper));

        private static void OnBoundPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = d as PasswordBox;

            if (d == null || !GetBindPassword(d))
            {
                return;
            }

            // Detaching while Password is written keeps that write from firing
            // HandlePasswordChanged and echoing back; the remove-then-add pair also leaves exactly
            // one subscription.
            passwordBox.PasswordChanged -= HandlePasswordChanged;
            var newPassword = (string)e.NewValue;

            // When the flag is set, the change came from typing and the box already holds this
            // text.
            if (!GetUpdatingPassword(passwordBox))
            {
                passwordBox.Password = newPassword;
            }

            passwordBox.PasswordChanged += HandlePasswordChanged;
        }

        private static void OnBindPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is not PasswordBox passwordBox)
            {
                return;
            }

            var oldBindPassword = (bool)e.OldValue;
            var newBindPassword = (bool)e.NewValue;

            // Toggling adds or removes the single PasswordChanged subscription; setting the same
            // value again raises no change, so handlers are not stacked.
            if (oldBindPassword)
            {
                passwordBox.PasswordChanged -= HandlePasswordChanged;
            }

            if (newBindPassword)
            {
                passwordBox.PasswordChanged += HandlePasswordChanged;
            }
        }

        private static void HandlePasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;

            // The flag stays set only for the duration of the write, so the resulting
            // OnBoundPasswordChanged leaves Password untouched.
            SetUpdatingPassword(passwordBox, true);
            SetBoundPassword(passwordBox, passwordBox.Password);
            SetUpdatingPassword(passwordBox, false);
        }

        public static void SetBindPassword(DependencyObject dp, bool value)
        {
            dp.SetValue(BindPasswordProperty, value);
        }

        public static bool GetBindPassword(DependencyObject dp)
        {
            return (bool)dp.GetValue(BindPasswordProperty);
        }

        public static string GetBoundPassword(DependencyObject dp)
        {
            return (string)dp.GetValue(BoundPasswordProperty);
        }

        public static void SetBoundPassword(DependencyObject dp, string value)
        {
            dp.SetValue(BoundPasswordProperty, value);
        }

        private static bool GetUpdatingPassword(DependencyObject dp)
        {
            return (bool)dp.GetValue(UpdatingPasswordProperty);
        }

        private static void SetUpdatingPassword(DependencyObject dp, bool value)
        {
            dp.SetValue(UpdatingPasswordProperty, value);
        }
    }
}
