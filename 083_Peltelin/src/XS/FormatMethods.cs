using System;
using System.Data;
using System.Windows.Forms;

namespace Peltelin.XS
{
    namespace Methods
    {
        class FormatMethods
        {
            Application App;

            internal FormatMethods(Application app)
            {
                this.App = app;
            }

            /// <summary>
            /// Method that formats a string to be a specific length, using
            /// a specific fill character. Fills in the Left of the string.
            /// </summary>
            /// <param name="strIn">Input String</param>
            /// <param name="FillChar">Character to Fill In</param>
            /// <param name="MaxLen">Final Filled Length</param>
            /// <returns>Returns the filled string.</returns>
            internal string FixedLengthLeft(string strIn, string FillChar, int MaxLen)
            {
                int nInLength = strIn.Length;
                int nDiff = MaxLen - nInLength;
                int i;
                string strFill = "";
                FillChar = FillChar.Substring(0, 1);

                strFill = strIn;

                for (i = 0; i < nDiff; i++)
                {
                    strFill += FillChar;
                }
                //can't fill it if it's too long, so just cut it off!
                if (strFill.Length > MaxLen)
                {
                    strFill = strFill.Substring(0, MaxLen);
                }
                return strFill;
            }

            /// <summary>
            /// Method that formats a string to be a specific length, using
            /// a specific fill character. Fills in the Right of the string.
            /// </summary>
            /// <param name="strIn">Input String</param>
            /// <param name="FillChar">Character to Fill In</param>
            /// <param name="MaxLen">Final Filled Length</param>
            /// <returns>Returns the filled string.</returns>
            internal string FixedLengthRight(string strIn, string FillChar, int MaxLen)
            {
                int nInLength = strIn.Length;
                int nDiff = MaxLen - nInLength;
                int i;
                string strFill = "";
                FillChar = FillChar.Substring(0, 1);

                strFill = strIn;

                for (i = 0; i < nDiff; i++)
                {
                    strFill = FillChar + strFill;
                }
                //can't fill it if it's too long, so just cut it off!
                if (strFill.Length > MaxLen)
                {
                    strFill = strFill.Substring(strFill.Length - MaxLen, MaxLen);
                }
                return strFill;
            }

            /// <summary>
            /// Output always has three decimals, e.g. 500 gives "5+00.000" and 0.25 gives
            /// "0+00.250".
            /// </summary>
            internal string ConvertStationValueToText(double inVal)
            {
                int whole_hundreds;
                int hundreds_value;
                int working_value;
                decimal decimal_check_value;
                decimal parent_value;
                decimal hundreds_current_value;
             
                string hundreds_value_text;
                string final;

                whole_hundreds = 0;
                hundreds_value = 0;
                working_value = 0;
                decimal_check_value = Convert.ToDecimal(0);
                parent_value = Convert.ToDecimal(inVal);
                hundreds_current_value = Convert.ToDecimal(0);
              
                hundreds_value_text = "";
                final = "";
                
                // Splits a station into hundreds and remainder, e.g. 1234.5 gives 12 and 34,
                // rendered "12+34.500"; the (int) casts truncate toward zero.
                whole_hundreds = (int)(inVal / 100);

                hundreds_value = (int)(inVal - (whole_hundreds * 100));

                hundreds_current_value = Convert.ToDecimal(whole_hundreds * 100) + Convert.ToDecimal(hundreds_value);

                // Only the fraction below one is left here, e.g. 0.5 for 1234.5; it is done in
                // decimal so the test against zero is exact.
                decimal_check_value = Convert.ToDecimal(parent_value - hundreds_current_value);
            
                final = whole_hundreds.ToString() + "+";

                // Pads the remainder to two digits so 5 becomes "05", e.g. 1205 gives "12+05.000".
                final += FixedLengthRight(hundreds_value.ToString(), "0", 2);

                //if there's more to the value, then there is a decimal
                //if there isn't, just print the whole number.
                if (Decimal.Equals(decimal_check_value, Convert.ToDecimal(0)) == false)
                {
                    // Rounds the fraction to three places, e.g. "0.5", so the text after the dot
                    // can be reformatted below.
                    hundreds_value_text = Decimal.Round(decimal_check_value, 3).ToString();

                    working_value = hundreds_value_text.IndexOf(".");

                    // With no dot in the rounded text there is no fraction to print, so three
                    // zeros are used to keep the width the same.
                    if (working_value < 1)
                    {
                        return final += ".000";
                    }
                    // Format "#.000" drops the leading zero and pads to three places, so ".5"
                    // becomes ".500".
                    final += String.Format("{0:#.000}", Convert.ToDecimal(hundreds_value_text.Substring(working_value)));
                }
                else
                {
                    final += ".000";
                }

                return final;

            }

            /// <summary>
            /// Text such as "12+34.5" gives 1200 + 34.5 = 1234.5, and "12+" gives 1200. Text with
            /// no "+", or a leading "+", gives 0, as does any text that fails to parse.
            /// </summary>
            internal double ConvertStationTextToValue(string inVal)
            {
                int plus;
                double hundreds_value;
                double remainder_value;
                double final_value;

                plus = 0;
                hundreds_value = 0;
                remainder_value = 0;
                final_value = 0;


                try
                {
                    plus = inVal.IndexOf("+");

                    // The "+" must have at least one digit before it; the length check rejects
                    // inputs such as "1+".
                    if (plus > 0 && inVal.Length > 2)
                    {
                        // A trailing "+" leaves no remainder to parse, so only the hundreds are
                        // counted.
                        if (plus < (inVal.Length - 1))
                        {
                            hundreds_value = (Convert.ToDouble(inVal.Substring(0, plus).ToString())) * 100;
                            remainder_value = Convert.ToDouble(inVal.Substring(plus + 1).ToString());
                        }
                        else
                        {
                            hundreds_value = (Convert.ToDouble(inVal.Substring(0, plus).ToString())) * 100;
                        }
                    }
                    final_value = hundreds_value + remainder_value;
                }
                catch
                {
                    final_value = 0;
                }

                return final_value;
            }

            /// <summary>
            /// Splits "station/region" on the first "/" and shows it as "12+34.500 / region". A
            /// missing station part is formatted as empty text, and a missing region drops the " /
            /// " part.
            /// </summary>
            internal string ValidatedStationRegionDisplay(string valid_value)
            {
                int slash;
                string the_station;
                string the_region;
                string final_string;

                slash = 0;
                the_station = "";
                the_region = "";

                final_string = "";

                if (valid_value.Length > 0)
                {
                    slash = valid_value.IndexOf("/");

                    if (slash < 0)
                    {
                        the_station = valid_value;
                    }
                    else
                    {
                        if (slash > 0)
                        {
                            the_station = valid_value.Substring(0, slash);
                        }
                        if (slash + 1 < valid_value.Length)
                        {
                            the_region = valid_value.Substring(slash + 1);
                        }
                    }

                    // Goes through App.FormatMethods rather than calling this instance directly.
                    final_string = App.FormatMethods.ValidatedStationDisplay(the_station);

                    if (the_region.Length > 0)
                    {
                        final_string.Trim();
                        final_string += " / ";
                        final_string += the_region;
                    }
                }

                return final_string;
            }

            /// <summary>
            /// Accepts plain numbers or "hundreds+remainder" text and returns the standard station
            /// text. Plain numbers are not guarded here, so text that does not parse throws.
            /// </summary>
            internal string ValidatedStationDisplay(string valid_value)
            {
                int plus;
                double station_value;
                string final_string;

                final_string = "";
                plus = 0;
                station_value = 0;

                if (valid_value.Length > 0)
                {
                    plus = valid_value.IndexOf("+");

                    if (plus < 0)
                    {
                        station_value = Convert.ToDouble(valid_value);
                    }
                    else
                    {
                        station_value = ConvertStationTextToValue(valid_value);
                    }
                    final_string = ConvertStationValueToText(station_value);
                }

                return final_string;
            }

            /// <summary>
            /// Empty input counts as valid. With a "+", both sides must parse, so "12+" fails
            /// because the empty text after it does not convert.
            /// </summary>
            internal bool IsValidStationValue(string station_value)
            {
                int plus;
                bool return_value;

                plus = 0;
                return_value = true;

                if (station_value.Length > 0)
                {
                    //try to make conversion
                    try
                    {
                        plus = station_value.IndexOf("+");

                        // A "+" at position zero is not treated as a separator, so the whole text
                        // is parsed as one number.
                        if (plus > 0)
                        {
                            Convert.ToDouble(station_value.Substring(0, plus));
                            plus++;
                            Convert.ToDouble(station_value.Substring(plus, station_value.Length - plus));
                        }
                        else
                        {
                            Convert.ToDouble(station_value);
                        }
                    }
                    catch
                    {
                        return_value = false;
                    }
                }

                return return_value;
            }


            /// <summary>
            /// Builds "alignment : begin/region --- end/region :: type". The alignment and regions
            /// are left out when empty, but the stations are always included.
            /// </summary>
            internal string TypicalSectionLimitsDisplay(string alignment, string begin_region, string begin_station, string end_region, string end_station, string limit_type)
            {
                string final_string;

                final_string = "";

                if(alignment.Length > 0)
                {
                    final_string += alignment;
                    final_string += " : ";
                }

                //BEGIN
                final_string += begin_station;

                if (begin_region.Length > 0)
                {
                    final_string += "/" + begin_region;
                }

                final_string += " --- ";

                //END

                final_string += end_station;

                if (end_region.Length > 0)
                {
                    final_string += "/" + end_region;
                }

                //limit_type should always be a value, so we don't have to test it.
                final_string += " :: " + limit_type;

                return final_string;
            }

            /// <summary>
            /// Format a road name based upon it's type. Strip off the description.
            /// </summary>
            /// <param name="road_name">EZ Road Name</param>
            /// <param name="limit_type">EZ Road Limit Type</param>
            /// <returns>Printable and cut down string</returns>
            internal string RoadNameOutputDisplay(string road_name, string limit_type)
            {
                string return_str;

                return_str = road_name;

                //Maximum length, cut everything else off
                if (return_str.Length > 15)
                {
                    return_str = return_str.Substring(0, 15);
                }

                //Add in type identification
                // .Undivided
                // .Right Roadways
                // .Left Roadways
                // .Sidewalks
                // .Left Sidewalk
                // .Right Sidewalk

                if (limit_type == "Undivided")
                { return_str += " Rdwy"; };

                if (limit_type == "Right Roadway")
                { return_str += " Rdwy Rt"; };

                if (limit_type == "Left Roadway")
                { return_str += " Rdwy Lt"; };

                if (limit_type == "Sidewalk")
                { return_str += " SW"; };

                if (limit_type == "Left Sidewalk")
                { return_str += " SW Lt"; };

                if (limit_type == "Right Sidewalk")
                { return_str += " SW Rt"; };

                return return_str;
            }

            /// <summary>
            /// This is a simple function used to convert integer string values to their
            /// "live" double counterparts. If the value can't be converted, zero
            /// is returned.
            /// </summary>
            /// <param name="in_value">The value to convert</param>
            /// <returns>Returns the converted value (if no errors)</returns>
            internal double StringToDouble(string in_value)
            {
                try
                {
                    return Convert.ToDouble(in_value);
                }
                catch
                {
                    return 0;
                }
            }

            /// <summary>
            /// This is a simple function used to convert integer string values to their
            /// "live" long counterparts. If the value can't be converted, zero
            /// is returned.
            /// </summary>
            /// <param name="in_value">The value to convert</param>
            /// <returns>Returns the converted value (if no errors)</returns>
            internal long StringToInt64(string in_value)
            {
                int in_work;
                try
                {
                    in_work = in_value.IndexOf(".");

                    if(in_work > 0)
                    {
                        in_value = in_value.Substring(0, in_work);
                    }

                    return Convert.ToInt64(in_value);
                }
                catch
                {
                    return 0;
                }
            }

            /// <summary>
            /// This function simply cleans the string of any character that might break
            /// up a DataView.RowFilter string. NOTE that the ' in FirstName or LastName
            /// fields were a huge issue.
            /// </summary>
            internal string CleanRowFilter(string in_value)
            {
                string out_value;
                out_value = "";
                char test;

                for (int i = 0; i < in_value.Length; i++)
                {
                    test = in_value[i];

                    if (test.ToString() != "'")
                    {
                        test = in_value[i];
                        if (test.ToString() != "\"")
                        {
                            out_value += in_value[i].ToString();
                        }
                    }
                }

                //testing for the ' character for RowFilter error prevention
                return out_value;

            }
        }
    }
}
