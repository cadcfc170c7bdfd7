/*
 * WPF value converter that shows a bound element for every value except the exact string "Draw
 * Perpendicular", which collapses it.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace PavementMarkingToolsCore
{
    [System.Windows.Localizability(System.Windows.LocalizationCategory.NeverLocalize)]
    public sealed class InvertDrawPerpendicularToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            bool bVal = false;
            // Null and non-string values never match, so they yield Visible.
            if (value is string)
                bVal = (value as string) == "Draw Perpendicular";
            bVal = !bVal;
            return bVal ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType,
            object parameter, System.Globalization.CultureInfo culture)
        {
            // Visible converts back to true; Hidden, Collapsed and non-Visibility values give
            // false.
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
