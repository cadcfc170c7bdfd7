/*
 * WPF value converter that inverts a boolean into visibility: true collapses the bound element,
 * while false, null or any non-boolean value makes it visible.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace PavementMarkingToolsCore
{
    [System.Windows.Localizability(System.Windows.LocalizationCategory.NeverLocalize)]
    public sealed class InvertedBooleanToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            bool bVal = false;
            if (value is bool)
            {
                bVal = (bool)value;
            }
            else if (value is Nullable<bool>)
            {
                Nullable<bool> tmp = (Nullable<bool>)value;
                bVal = tmp.HasValue ? tmp.Value : false;
            }
            // Unrecognized or null input is still false at this point, so the inversion turns it
            // into Visible.
            bVal = !bVal;
            return bVal ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType,
            object parameter, System.Globalization.CultureInfo culture)
        {
            // Visible maps back to true and every other value to false, with no inversion step.
            if (value is Visibility)
            {
                return (Visibility)value == Visibility.Visible;
            }
            else
            {
                return false;
            }
        }
    }
}
