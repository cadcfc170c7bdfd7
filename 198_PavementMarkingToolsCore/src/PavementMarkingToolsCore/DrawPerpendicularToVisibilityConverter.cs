/*
 * Two WPF value converters that show an element only for one exact, case-sensitive mode string and
 * collapse it for any other value, including null or non-string input. ConvertBack does not
 * rebuild the string: it returns true for Visible and false for anything else.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Converts the string "Draw Perpendicular" to Visible, any other value to Collapsed
    /// </summary>
    [Localizability(LocalizationCategory.NeverLocalize)]
    public sealed class DrawPerpendicularToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            Boolean visible = false;
            // The `is string` test is false for null, so null input stays collapsed.
            if (value is string)
                visible = (value as string) == "Draw Perpendicular";
            return visible ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is Visibility)
            {
                return ((Visibility)value) == Visibility.Visible;
            }
            return false;
        }
    }


    /// <summary>
    /// Converts the string "Entity Points" to Visible, any other value to Collapsed
    /// </summary>
    [Localizability(LocalizationCategory.NeverLocalize)]
    public sealed class ElementPointsToVisibilityConverter : IValueConverter
    {
        /// <summary>
        /// Same pattern as above, keyed on "Entity Points".
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            Boolean isHidden = false;
            if (value is string)
            isHidden = (value as string) == "Entity Points";
            return isHidden ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is Visibility)
            {
                // Return true means is not hidden
                return ((Visibility)value) == Visibility.Visible;
                
            }
            return false;
        }
    }
}
