/*
 * Converts between a bound dimension value and a normalized width-by-height string of feet and
 * inches. Convert passes the value through unchanged. ConvertBack works in stages: it strips every
 * character except digits, 'x', ' and ", and drops a unit mark that directly follows another mark.
 * When exactly one 'x' sits strictly inside the text, it parses each side into feet and inches,
 * caps each side at 999 total inches and rebuilds the string. Input that does not fit that shape
 * comes back as the filtered text, and any other exception is logged and yields an empty string.
 */
using Common;
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Controls;
using System.Windows.Data;

namespace BelneVel.Forms
{
    public class FieldDimensions : IValueConverter
    {
        /// <summary>
        /// Returns the source value as is, so no formatting happens on the way to the control.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            try
            {
                return value;
            }
            catch (Exception e)
            {
                LogUtility.Log("ToolboxCommon - FieldDimensions: " + e.Message);
            }
            return string.Empty;
        }

        /// <summary>
        /// Normalizes typed text such as "10' 6 x 48" into 10'6"x48". The result is a string boxed
        /// as an object.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            try
            {
                // Keeps only digits, lowercase 'x' and the two unit marks, so spaces, letters
                // (including a capital X) and other punctuation vanish. A null value throws here
                // and reaches the outer catch.
                string str = new string((from c in value.ToString()
                                            where char.IsDigit(c) || c == 'x' || c == '"' || c == '\''
                                            select c).ToArray());
                //duplicate removal
                StringBuilder s = new StringBuilder();
                // Starts as a space so the first character is never treated as a repeated mark.
                char previousCharacter = ' ';
                foreach (char currentChar in str)
                {
                    //If this and the previous are feet or inches, skip
                    if ((previousCharacter == '"' || previousCharacter == '\'') && (currentChar == '"' || currentChar == '\'')) continue;
                    // Only kept characters update the previous one, so a run of marks such as '"'
                    // collapses to its first mark.
                    previousCharacter = currentChar;
                    s.Append(currentChar);
                }
                str = s.ToString();
                s.Clear();
                // Parsing needs exactly one 'x' with something on both sides. "x5", "5x" and
                // "5x6x7" skip parsing and return the filtered text.
                if ((str.Count(c => c == 'x') == 1 && str.IndexOf('x') != 0) && str.IndexOf('x') != (str.Length - 1))
                {
                    //feet inch conversion
                    try
                    {
                        int xFeet = 0;
                        int xInch = 0;
                        int yFeet = 0;
                        int yInch = 0;
                        // True while reading the width before the 'x', false while reading the
                        // height.
                        bool xDim = true;//x or y
                        foreach (char currentChar in str)
                        {
                            if (char.IsDigit(currentChar)) s.Append(currentChar);
                            else
                            {
                                if (currentChar == '\'')
                                {
                                    // A mark with no digits before it, as in "'x5", makes
                                    // int.Parse fail on an empty string, and the inner catch then
                                    // returns the filtered text.
                                    if (xDim) xFeet = int.Parse(s.ToString());
                                    else yFeet = int.Parse(s.ToString());
                                }
                                else if (currentChar == '"')
                                {
                                    if (xDim) xInch = int.Parse(s.ToString());
                                    else yInch = int.Parse(s.ToString());
                                }
                                else if (currentChar == 'x')
                                {
                                    if (s.Length > 0)
                                    {
                                        // Loose digits before the 'x' count as inches and are
                                        // appended after the digits of any inches already read.
                                        // For "10'6x48" this gives int.Parse("0" + "6") = 6, and
                                        // the trailing 48 becomes the height in inches the same
                                        // way.
                                        if (xDim) xInch = int.Parse(xInch.ToString() + s.ToString());
                                        else yInch = int.Parse(yInch.ToString() + s.ToString());
                                    }
                                    xDim = false;
                                }
                                // Each mark or 'x' consumes the digits collected so far.
                                s.Clear();
                            }
                        }
                        //trailing digits are y inches
                        if (s.Length > 0) yInch = int.Parse(yInch + s.ToString());
                        //enforce max
                        if (xFeet * 12 + xInch > 999)
                        {
                            // A side over 999 inches becomes a flat 999". For "90'x12", 90*12 =
                            // 1080, so the result is 999"x12".
                            xFeet = 0;
                            xInch = 999;
                        }
                        if (yFeet * 12 + yInch > 999)
                        {
                            yFeet = 0;
                            yInch = 999;
                        }
                        //return result
                        string result = string.Empty;
                        // Zero parts are left out, so "0x0" comes back as just "x". Traced,
                        // "10'6x48" becomes 10'6"x48".
                        if (xFeet != 0) result += xFeet + "'";
                        if (xInch != 0) result += xInch + "\"";
                        result += "x";
                        if (yFeet != 0) result += yFeet + "'";
                        if (yInch != 0) result += yInch + "\"";

                        return result;
                    }
                    catch
                    {
                        // Parse failures, including digit runs too large for an int, fall back to
                        // the filtered, de-duplicated text.
                        return str;
                    }
                }
                else
                {
                    return str;
                }
            }
            catch (Exception e)
            {
                LogUtility.Log("ToolboxCommon - FieldDimensions: " + e.Message);
            }
            // Reached only after a logged exception.
            return string.Empty;
        }
    }
}
