/*
 * A button with image, text and an optional description, where a HasDescription flag is kept in
 * step with Description so templates can show or hide the description area. The flag is recomputed
 * along three paths: the CLR setter, the dependency property change callback, and EndInit after
 * initialization.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace App.Controls
{
    public sealed class ImageButton : System.Windows.Controls.Button
    {
        public ImageButton()
        {
        }

        public override void EndInit()
        {
            base.EndInit();
            // EndInit runs once XAML initialization is complete, so the flag reflects whatever
            // Description the markup supplied, even if no change callback fired.
            HasDescription = string.IsNullOrEmpty(Description) ? false : true;
        }

        public static readonly DependencyProperty ImageProperty = DependencyProperty.Register("Image", typeof(DrawingImage), typeof(ImageButton));
        public DrawingImage Image
        {
            get { return GetValue(ImageProperty) as DrawingImage; }
            set { SetValue(ImageProperty, value); }
        }

        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text", typeof(string), typeof(ImageButton));
        public string Text
        {
            get { return GetValue(TextProperty) as string; }
            set { SetValue(TextProperty, value); }
        }

        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register("Description", typeof(string), typeof(ImageButton), new PropertyMetadata(OnDescriptionChanged));
        public string Description
        {
            get { return GetValue(DescriptionProperty) as string; }
            set
            {
                SetValue(DescriptionProperty, value);
                HasDescription = string.IsNullOrEmpty(value) ? false : true;
            }
        }

        public static readonly DependencyProperty HasDescriptionProperty = DependencyProperty.Register("HasDescription", typeof(bool), typeof(ImageButton));
        public bool HasDescription
        {
            get { return (bool)GetValue(HasDescriptionProperty); }
            set { SetValue(HasDescriptionProperty, value); }
        }

        /// <summary>
        /// Runs for every change, including bindings and styles that bypass the CLR setter; for
        /// example, Description "Export" gives true, while null or "" gives false.
        /// </summary>
        private static void OnDescriptionChanged(DependencyObject sender, DependencyPropertyChangedEventArgs ev)
        {
            sender.SetValue(HasDescriptionProperty, string.IsNullOrEmpty(sender.GetValue(DescriptionProperty) as string) ? false : true);
        }
    }
}
