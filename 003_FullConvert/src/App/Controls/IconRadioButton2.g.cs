namespace App.Controls {
    using System.Windows;
    using System.Windows.Controls;
    
    
    public sealed class IconRadioButton2 : System.Windows.Controls.RadioButton {
        
        public IconRadioButton2() {
        }
        
        public static readonly DependencyProperty IconProperty = DependencyProperty.Register("k", typeof(string), typeof(IconRadioButton2));
        
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("d", typeof(string), typeof(IconRadioButton2));
        
        public string Icon {
            get {
                return (this.GetValue(IconRadioButton2.IconProperty) as string);
            }
            set {
                this.SetValue(IconRadioButton2.IconProperty, value);
            }
        }
        
        public string Text {
            get {
                return (this.GetValue(IconRadioButton2.TextProperty) as string);
            }
            set {
                this.SetValue(IconRadioButton2.TextProperty, value);
            }
        }
        
        public string GetIconMarkup() {
            return Util.FontAwesome.Xaml(this.Icon);
        }
    }
}
