/*
 * Negates a boolean binding in both directions, handling both bool and nullable bool targets.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace App.Controls
{
    [ValueConversion(typeof(bool?), typeof(bool))]
    public sealed class NullableBoolInverter : IValueConverter
    {
        public NullableBoolInverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (targetType == typeof(bool))
            {
                // For a bool target, null becomes false, true becomes false and false becomes
                // true.
                return value != null && !(bool)value;
            }
            else if (targetType == typeof(bool?))
            {
                bool? flag = (bool?)value;

                // For a bool? target, null passes through unchanged and any other value is
                // negated.
                if (flag == null)
                {
                    return value;
                }

                flag = (bool?)value;
                return flag == null ? null : new bool?(!flag.GetValueOrDefault());
            }

            throw new InvalidOperationException("Unsupported target type");
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Negation is its own inverse, so the same logic serves the reverse direction.
            return Convert(value, targetType, parameter, culture);
        }
    }
}
