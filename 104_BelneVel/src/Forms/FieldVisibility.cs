/*
 * Maps a bool to a size string: true becomes "Auto" and false becomes "0". A value that is not a
 * bool, including null, fails the cast, is logged and is treated as false. Converting back always
 * returns null.
 */
using Common;
using System;
using System.Globalization;
using System.Windows.Data;

namespace BelneVel.Forms
{
    public class FieldVisibility : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            try
            {
                bool boolean = (bool)value;
                if (boolean) {
                    return "Auto";
                }
                else {
                    return "0";
                }
            }
            catch (Exception e)
            {
                LogUtility.Log("ToolboxCommon - FieldVisibility: " + e.Message);
            }
            return "0";
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
