/*
 * Builds a pavement-marking model from a PayItem. It copies the id and description, reads stripe
 * and skip lengths from the first digits-dash-digits run in the layer name, and splits the
 * description on commas, honouring quotes, into a short description plus color, style and width. A
 * static lookup finds a marking in a list by its display string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Common;
using static Common.Utilities.Utility;

namespace PavementMarkingToolsCore
{
    public class PavementMarking
    {
        public PavementMarking() { }
        /// <summary>
        /// ParseDescription reads payItem.Description, not attributes.Description, and replaces the
        /// Description set just above it.
        /// </summary>
        public PavementMarking(PayItem payItem)
        {
            this.PavementPayItem = payItem;
            // This is built before ParseDescription runs, so the display keeps the full attribute
            // description. GetPavementMarkingFromName matches against this exact string.
            this.PayitemDisplay = payItem.attributes.Id + "-" + payItem.attributes.Description;
            this.Id = payItem.attributes.Id;
            this.Description = payItem.attributes.Description;
            this.ParsePayItemLengths(payItem);
            this.ParseDescription(payItem);
        }

        public string Id { get; set; }
        public string Description { get; set; }

        public string Color { get; set; }
        public string Style { get; set; }
        public string Width { get; set; }
        public string PayitemDisplay { get; set; }
        public PayItem PavementPayItem { get; set; }
        public PayItem MarkerPayItem { get; set; }
        public double StripeLength { get; set; }
        public double SkipLength { get; set; }

        private double GatLengthFromAdhocs(string name, PayItem payitem)
        {
            if (payitem.attributes.adhoc == null) return 0;
            if (payitem.attributes.adhoc.Length < 1) return 0;
            foreach(Adhoc adhoc in payitem.attributes.adhoc)
            {
                if (adhoc.Name.Replace("\"", "").ToLower() == name) return Convert.ToDouble(adhoc.Value.Replace("\"", ""));
            }
            return 0;
        }

        /// <summary>
        /// Needs at least three fields, or indexing throws. Fields are not trimmed, so "A, B,
        /// White, Solid, 6" gives Description "A,  B" with two spaces, and Color " White". With
        /// exactly three fields, the first field is both the Color and part of the Description.
        /// </summary>
        private void ParseDescription(PayItem payItem)
        {
            List<string> parts = ParseDelimitedString(payItem.Description, ',');
            int count = parts.Count;
            this.Description = string.Format("{0}, {1}", parts[0], parts[1]);
            this.Color = parts[count-3];
            this.Style = parts[count-2];
            this.Width = parts[count-1];
        }

        /// <summary>
        /// A character state machine with three modes: between fields, inside an unquoted field,
        /// and inside a quoted field. A quote opens a quoted field only as the first character of a
        /// field; elsewhere it is kept literally. Inside quotes, a doubled opening quote gives one
        /// literal quote, so 'a''b',c gives a'b and c. The other quote kind is kept as text.
        /// </summary>
        public static List<string> ParseDelimitedString(string value, char delimiter)
        {
            bool insideQuotes = false;
            bool insideFieldValue = false;
            bool quotedValueIsClosed = false;
            char escapeCharacter = '\0';

            List<string> values = new List<string>();
            StringBuilder currentValue = new StringBuilder();

            foreach (char character in value)
            {
                if (insideFieldValue)
                {
                    if (character == delimiter)
                    {
                        values.Add(currentValue.ToString());
                        currentValue.Remove(0, currentValue.Length);
                        insideFieldValue = false;
                    }
                    else
                    {
                        currentValue.Append(character);
                    }
                }
                else if (insideQuotes)
                {
                    if (character == '\'' && character == escapeCharacter || character == '"' && character == escapeCharacter)
                    {
                        if (quotedValueIsClosed)
                        {
                            quotedValueIsClosed = false;
                            currentValue.Append(character);
                        }
                        else
                        {
                            quotedValueIsClosed = true;
                        }
                    }
                    else if (quotedValueIsClosed && character == delimiter)
                    {
                        values.Add(currentValue.ToString());
                        currentValue.Remove(0, currentValue.Length);
                        insideQuotes = false;
                    }
                    else if (quotedValueIsClosed == false)
                    {
                        currentValue.Append(character);
                    }
                    else
                    {
                        // Characters after a closing quote are ignored.
                    }
                }
                else
                {
                    // A field that starts with a space is unquoted, so a later quote in it stays
                    // literal text.
                    if (character == '\'' || character == '"')
                    {
                        escapeCharacter = character;
                        insideQuotes = true;
                        insideFieldValue = false;
                        quotedValueIsClosed = false;
                    }
                    else if (character == delimiter)
                    {
                        insideQuotes = false;
                        insideFieldValue = false;
                        values.Add(string.Empty);
                    }
                    else
                    {
                        insideQuotes = false;
                        insideFieldValue = true;
                        currentValue.Append(character);
                    }
                }
            }

            // A string ending in a delimiter adds no trailing empty field, so "a," gives only "a".
            // Empty input gives an empty list, and an unclosed quote keeps its text.
            if (insideQuotes || insideFieldValue)
                values.Add(currentValue.ToString());

            return values;
        }

        /// <summary>
        /// Takes the first digits-dash-digits run in the layer name: "WHITE-10-30" gives stripe 10
        /// and skip 30. Only integers match, so "12.5-30" gives stripe 5. With no match, both
        /// lengths stay 0. A null layer throws from Regex.Match.
        /// </summary>
        private void ParsePayItemLengths(PayItem payItem)
        {
            this.StripeLength = 0.0;
            this.SkipLength = 0.0;
            string layer = payItem.attributes.Layer;
            string regPattern = @"(?<stripeLength>\d+)-(?<skipLength>\d+)";
            Regex reg = new Regex(regPattern, RegexOptions.ECMAScript);
            Match match = reg.Match(layer);
            if (!match.Success) return;
            // A successful match always has three groups: the whole match plus the two named
            // groups.
            if (match.Groups.Count == 3)
            {
                this.SkipLength = Convert.ToDouble(match.Groups["skipLength"].Value);
                this.StripeLength = Convert.ToDouble(match.Groups["stripeLength"].Value);
            }
        }

        /// <summary>
        /// A linear search with an ordinal, case-sensitive comparison. It returns the first marking
        /// whose PayitemDisplay equals the name, or null if none does. Each marking in the list
        /// must have a non-null PayitemDisplay.
        /// </summary>
        public static PavementMarking GetPavementMarkingFromName(List<PavementMarking> markings, string name)
        {
            foreach(PavementMarking mark in markings)
            {
                if (mark.PayitemDisplay.Equals(name)) return mark;
            }
            return null;
        }
    }
}
