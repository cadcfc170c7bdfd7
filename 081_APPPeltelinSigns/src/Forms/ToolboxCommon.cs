/*
 * Supplies two WPF binding converters and a shared animation helper for the sign toolbox forms.
 * FieldVisibility turns a boolean into the text "Auto" or "0". FieldDimensions passes values out
 * unchanged, but on the way back it rewrites typed dimension text into a normalized
 * feet-and-inches "WxH" string. ToolboxCommon.HighlightStep flashes a color property of any
 * element to signal success or failure, taking the success start color from the AutoCAD COLORTHEME
 * system variable. Every method catches exceptions, logs them through Common.LogUtility and
 * returns a fallback instead of throwing.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Microsoft.Win32;
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Animation;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Windows;
using System.Windows.Threading;
using Autodesk.AutoCAD.Internal;
using APP.PeltelinSigns.Forms;
using Autodesk.AutoCAD.Geometry;

namespace APP.PeltelinSigns.Forms
{
    public class FieldVisibility : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            try
            {
                // The cast throws for null or non-boolean input; the catch logs it and the method
                // falls through to "0", the same result as false.
                if ((bool)value)
                    return "Auto";
                else
                    return "0";
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxCommon - FieldVisibility: " + exp.Message);
            }

            return "0";
        }

        /// <summary>
        /// One-way only: conversion back is not supported and always returns null.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }

    public class FieldDimensions : IValueConverter
    {
        /// <summary>
        /// Values reach the view unchanged; only edits going back to the source are reformatted.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            try
            {
                return value;
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxCommon - FieldDimensions: " + exp.Message);
            }

            return string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            try
            {
                // Keeps only digits, lowercase 'x', double quotes and apostrophes, so spaces,
                // words and an uppercase 'X' are dropped; a null value throws here and the outer
                // catch returns an empty string.
                string text = new string(value.ToString().Where(c => char.IsDigit(c) || c == 'x' || c == '"' || c == '\'').ToArray());
                StringBuilder sb = new StringBuilder();

                // Collapses a run of foot/inch marks to its first mark: a mark right after another
                // mark is skipped and does not update last, so 5'"6 becomes 5'6.
                char last = ' ';
                foreach (char c in text)
                {
                    if (last == '"' || last == '\'')
                    {
                        switch (c)
                        {
                            case '"': continue;
                            case '\'': continue;
                        }
                    }

                    last = c;
                    sb.Append(c);
                }
                text = sb.ToString();
                sb.Clear();

                // Reformatting needs exactly one 'x' with text on both sides; otherwise the
                // filtered text is returned as is, e.g. "4x" or "3x4x5".
                if (text.Where(c => c == 'x').Count() != 1 || text.IndexOf('x') == 0 || text.IndexOf('x') == (text.Length - 1))
                    return text;

                // Any parse failure returns the filtered text unformatted, such as a mark with no
                // digits before it ('x4) or a number too large for int.
                try
                {
                    int feet = 0;
                    int inch = 0;
                    int feet2 = 0;
                    int inch2 = 0;
                    // work1 is true while the first dimension is read and turns false at the 'x';
                    // it decides which pair of feet/inch fields each number goes into.
                    bool work1 = true;

                    foreach (char c in text)
                    {
                        if (char.IsDigit(c))
                            sb.Append(c);
                        else
                        {
                            if (c == '\'')
                            {
                                if (work1)
                                    feet = int.Parse(sb.ToString());
                                else
                                    feet2 = int.Parse(sb.ToString());
                            }
                            else if (c == '"')
                            {
                                if (work1)
                                    inch = int.Parse(sb.ToString());
                                else
                                    inch2 = int.Parse(sb.ToString());
                            }
                            else if (c == 'x')
                            {
                                // Digits with no mark before the 'x' are taken as inches and
                                // appended as text to any inches already read, so 5"3x gives 53
                                // inches.
                                if (sb.Length != 0)
                                {
                                    if (work1)
                                        inch = int.Parse(inch.ToString() + sb.ToString());
                                    else
                                        inch2 = int.Parse(inch2.ToString() + sb.ToString());
                                }

                                work1 = false;
                            }

                            sb.Clear();
                        }
                    }

                    // Digits left after the last mark become the second dimension's inches in the
                    // same way.
                    if (sb.Length != 0)
                        inch2 = int.Parse(inch2.ToString() + sb.ToString());

                    // Each side is capped at 999 total inches; a larger value becomes 0 feet 999
                    // inches, e.g. 90' (1080") becomes 999".
                    if (((feet * 12) + inch) > 999)
                    {
                        feet = 0;
                        inch = 999;
                    }

                    if (((feet2 * 12) + inch2) > 999)
                    {
                        feet2 = 0;
                        inch2 = 999;
                    }

                    // Zero parts are omitted, so a side can be empty. Example: "4' 6" x 30"
                    // filters to 4'6"x30, parses to feet 4, inch 6, inch2 30 and returns 4'6"x30".
                    string result = string.Empty;
                    if (feet != 0)
                        result += feet.ToString() + "'";
                    if (inch != 0)
                        result += inch.ToString() + "\"";

                    result += "x";

                    if (feet2 != 0)
                        result += feet2.ToString() + "'";
                    if (inch2 != 0)
                        result += inch2.ToString() + "\"";

                    return result;
                }
                catch { return text; }
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxCommon - FieldDimensions: " + exp.Message);
            }

            return string.Empty;
        }
    }

    public class ToolboxCommon
    {
        /// <summary>
        /// Animates the Color reached through path on fe, such as "Foreground.Color". The path must
        /// resolve to a Color through fe's current property values; otherwise the error is logged.
        /// </summary>
        public static void HighlightStep(FrameworkElement fe, string path, bool success)
        {
            try
            {
                Storyboard sb = new Storyboard();
                ColorAnimation ca = new ColorAnimation();

                // On success the color flashes to GreenYellow, starting from white when COLORTHEME
                // is 0 and from black otherwise. On failure it flashes red to gold under either
                // theme.
                if (success)
                {
                    if (int.Parse(AcadApp.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    {
                        ca.To = System.Windows.Media.Colors.GreenYellow;
                        ca.From = System.Windows.Media.Colors.White;
                    }
                    else
                    {
                        ca.To = System.Windows.Media.Colors.GreenYellow;
                        ca.From = System.Windows.Media.Colors.Black;
                    }
                }
                else
                {
                    if (int.Parse(AcadApp.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    {
                        ca.From = System.Windows.Media.Colors.Red;
                        ca.To = System.Windows.Media.Colors.Gold;
                    }
                    else
                    {
                        ca.From = System.Windows.Media.Colors.Red;
                        ca.To = System.Windows.Media.Colors.Gold;
                    }
                }

                // Half a second each way, auto-reversed and repeated three times, runs about three
                // seconds. FillBehavior.Stop returns the property to its unanimated value
                // afterwards.
                ca.Duration = new Duration(TimeSpan.FromSeconds(.5));
                ca.AutoReverse = true;
                ca.RepeatBehavior = new RepeatBehavior(3);
                ca.FillBehavior = FillBehavior.Stop;

                Storyboard.SetTarget(ca, fe);
                Storyboard.SetTargetProperty(ca, new PropertyPath(path));
                sb.Children.Add(ca);
                sb.Begin();
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxCommon - HighlightStep: " + exp.Message);
            }
        }
    }
}
