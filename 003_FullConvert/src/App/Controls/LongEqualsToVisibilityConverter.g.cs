namespace App.Controls {
    using System;
    using System.Windows;
    using System.Windows.Data;
    
    
    [System.Windows.Data.ValueConversionAttribute(typeof(long), typeof(System.Windows.Visibility))]
    public sealed class LongEqualsToVisibilityConverter : object, System.Windows.Data.IValueConverter {
        
        public LongEqualsToVisibilityConverter() {
        }
        
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture) {
            long? longValue = value as long?;
            if ((parameter == null)) {
                if ((longValue == 0L)) {
                    return System.Windows.Visibility.Collapsed;
                }
                return System.Windows.Visibility.Visible;
            }
            long parameterId = System.Convert.ToInt64(parameter);
            if ((longValue == parameterId)) {
                return System.Windows.Visibility.Visible;
            }
            return System.Windows.Visibility.Collapsed;
        }
        
        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture) {
            throw new System.NotImplementedException();
        }
    }
}
