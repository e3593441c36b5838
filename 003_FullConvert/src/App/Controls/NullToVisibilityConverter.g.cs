namespace App.Controls {
    using System;
    using System.Windows;
    using System.Windows.Data;
    
    
    [System.Windows.Data.ValueConversionAttribute(typeof(object), typeof(System.Windows.Visibility))]
    public sealed class NullToVisibilityConverter : object, System.Windows.Data.IValueConverter {
        
        public NullToVisibilityConverter() {
        }
        
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture) {
            if ((value == null)) {
                return System.Windows.Visibility.Visible;
            }
            return System.Windows.Visibility.Collapsed;
        }
        
        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture) {
            throw new System.NotImplementedException();
        }
    }
}
