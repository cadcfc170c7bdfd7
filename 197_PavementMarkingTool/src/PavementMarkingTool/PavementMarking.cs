/*
 * Turns a Common.PayItem into a pavement marking. The constructor copies the id and description,
 * reads the stripe and skip lengths from digits in the pay item's layer name, and splits the
 * description into a short label plus color, style and width. ParseDescription depends on the
 * quote-aware splitter ParseDelimitedString. The lookup helpers find a marking by its
 * PayitemDisplay text.
 */
using Common;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace PavementMarkingTool
{
    /// <summary>
    /// Used as input to the striping tool
    /// </summary>
    public class PavementMarking
    {
        public PavementMarking()
        { 
        }

        /// <summary>
        /// Order matters only for Description: it is first set from attributes.Description and then
        /// replaced by ParseDescription, which reads payItem.Description instead.
        /// </summary>
        public PavementMarking(PayItem payItem)
        {
            PavementPayItem = payItem;
            PayitemDisplay = payItem.attributes.Id + "-" + payItem.attributes.Description;
            Id=payItem.attributes.Id;
            Description=payItem.attributes.Description;
            ParsePayItemLengths(payItem);
            ParseDescription(payItem);
        }

        public string Id { get; set; }
        public string Description {get;set;}
        public string Color { get; set; }
        public string Style {get;set;}
        public string Width { get; set;}
        public string PayitemDisplay { get; set; }

        public Common.PayItem PavementPayItem { get; set; }
        public Common.PayItem MarkerPayItem { get; set; }
        public List<Common.PayItem> PayItems { get; set; }
        public double StripeLength { get; set; }
        public double SkipLength { get; set; }

        
        private double GatLengthFromAdhocs(string name, Common.PayItem payitem)
        {
            if (payitem.attributes.adhoc == null)
                return 0;

            if (payitem.attributes.adhoc.Length < 1)
                return 0;

            foreach (var adhoc in payitem.attributes.adhoc)
            {
                if (adhoc.Name.Replace("\"","").ToLower()==name)
                {
                    return Convert.ToDouble(adhoc.Value.Replace("\"", ""));
                }
            }
            return 0;
        }

        /// <summary>
        /// Needs at least three comma-separated fields or indexing throws. For "A, B, C, D, E",
        /// Description becomes the first two fields joined by ", ", and Color, Style and Width take
        /// the last three. Spaces after commas stay in the fields, so Color is " C". With only
        /// three fields, the first two feed both Description and Color/Style.
        /// </summary>
        private void ParseDescription(PayItem payItem)
        {
            List<string> splits = ParseDelimitedString(payItem.Description, ',');
            var len=splits.Count;
            Description = string.Format("{0}, {1}", splits[0], splits[1]);
            Color = splits[len-3];
            Style = splits[len-2];
            Width = splits[len-1];
        }

        /// <summary>
        /// Splits value on delimiter, treating a field that starts with ' or " as quoted. Inside a
        /// quoted field the delimiter is kept, a doubled quote yields one quote, and text after the
        /// closing quote up to the next delimiter is dropped. For a,,'x,y' the result is a, an
        /// empty string, and x,y. A trailing delimiter adds no empty last field, and an empty value
        /// gives an empty list.
        /// </summary>
        public  static List<string> ParseDelimitedString(string value, char delimiter)
        {
            var inQuotes = false;
            var inChar = false;
            var inDelimiter = false;
            var quoteChar = default(char);
            var buffer = new StringBuilder();
            var items = new List<string>();

            foreach (var chr in value)
            {
                if (inChar)
                {
                    if (chr == delimiter)
                    {
                        items.Add(buffer.ToString());
                        buffer.Remove(0, buffer.Length);
                        inChar = false;
                    }
                    else
                    {
                        buffer.Append(chr);
                    }
                }
                else if (inQuotes)
                {
                    if ((chr == '\'' && chr == quoteChar)
                        || (chr == '"' && chr == quoteChar))
                    {
                        if (inDelimiter)
                        {
                            inDelimiter = false;
                            buffer.Append(chr);
                        }
                        else
                        {
                            inDelimiter = true;
                            continue;
                        }
                    }
                    else if (inDelimiter && chr == delimiter)
                    {
                        items.Add(buffer.ToString());
                        buffer.Remove(0, buffer.Length);
                        inQuotes = false;
                    }
                    else if (!inDelimiter)
                    {
                        buffer.Append(chr);
                    }
                }
                else if (chr == '\'' || chr == '"')
                {
                    quoteChar = chr;
                    inQuotes = true;
                    inChar = false;
                    inDelimiter = false;
                }
                else if (chr == delimiter)
                {
                    inQuotes = false;
                    inChar = false;
                    items.Add(string.Empty);
                }
                else
                {
                    inQuotes = false;
                    inChar = true;
                    buffer.Append(chr);
                }
            }

            if (inQuotes || inChar)
            {
                items.Add(buffer.ToString());
            }

            return items;
        }

        /// <summary>
        /// Reads the lengths from the first digits-hyphen-digits run in the layer name, so "X
        /// 10-30" gives StripeLength 10 and SkipLength 30. Without such a run both stay 0.
        /// ECMAScript mode limits \d to ASCII 0-9.
        /// </summary>
        private void ParsePayItemLengths(PayItem payItem)
        {
            StripeLength = 0;
            SkipLength = 0;

            string layerName = payItem.attributes.Layer;

            var regex = new Regex("(?<stripeLength>\\d+)-(?<skipLength>\\d+)", RegexOptions.ECMAScript);                        
          
            Match match = regex.Match(layerName);
            if (!match.Success)
                return;

            if (match.Groups.Count == 3)
            {
                SkipLength=Convert.ToDouble( match.Groups["skipLength"].Value);
                StripeLength=Convert.ToDouble( match.Groups["stripeLength"].Value);
            }
        }

        /// <summary>
        /// Returns the first marking whose PayitemDisplay equals name exactly (ordinal,
        /// case-sensitive), or null if none does; the overload below does the same for an
        /// ObservableCollection.
        /// </summary>
        public static PavementMarking GetPavementMarkingFromName(List<PavementMarking> markings, string name)
        {
            foreach (var marking in markings)
            {
                if (marking.PayitemDisplay.Equals(name))
                    return marking;
            }
            return null;
        }
        public static PavementMarking GetPavementMarkingFromName(ObservableCollection<PavementMarking> markings, string name)
        {
            foreach (var marking in markings)
            {
                if (marking.PayitemDisplay.Equals(name))
                    return marking;
            }
            return null;
        }
    }
}
