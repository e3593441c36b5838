/*
 * A radio button with text, a description and an icon name that IconGlyph turns into markup
 * through FontAwesome.Xaml.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
    public sealed class IconRadioButton : System.Windows.Controls.RadioButton
    {
        public IconRadioButton()
        {
        }

        /// <summary>
        /// Registered under the name AwesomeIcon, which XAML and bindings use; code reads and
        /// writes it through GetIconName and SetIconName instead of a property.
        /// </summary>
        public static readonly DependencyProperty IconNameProperty = DependencyProperty.Register("AwesomeIcon", typeof(string), typeof(IconRadioButton));
        public string GetIconName()
        {
            return GetValue(IconNameProperty) as string;
        }

        public void SetIconName(string value)
        {
            SetValue(IconNameProperty, value);
        }

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text", typeof(string), typeof(IconRadioButton));
        public string Text
        {
            get { return GetValue(TextProperty) as string; }
            set { SetValue(TextProperty, value); }
        }

        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register("Description", typeof(string), typeof(IconRadioButton));
        public string Description
        {
            get { return GetValue(DescriptionProperty) as string; }
            set { SetValue(DescriptionProperty, value); }
        }

        /// <summary>
        /// Computed on every read from the stored icon name; as a plain property it raises no
        /// change notification when that name changes.
        /// </summary>
        public string IconGlyph
        {
            get { return Util.FontAwesome.Xaml(this.GetIconName()); }
        }
    }
}
