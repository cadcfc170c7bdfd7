/*
 * Reads the stripe and skip lengths of a pay item, so a list of these objects can be searched by
 * display name and each one carries its dash pattern. The constructor stores the pay item, builds
 * the display text from Id, a hyphen and Description, then parses the lengths. ParsePayItem tries
 * the adhoc attributes first and falls back to a number pair in the description; any value not
 * found stays 0.
 */
using Common;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;


namespace PlaceBlockGroup
{
    public class Conduits
    {
        public Conduits()
        {
        }

        public Conduits(PayItem payitem)
        {
            this.ConduitPayItem = payitem;
            // This Id-Description text is the key that GetPavementMarkingFromName matches, so
            // changing its format changes lookups.
            this.PayitemDisplay = $"{payitem.attributes.Id}-{payitem.attributes.Description}";
            this.ParsePayItem(payitem);
        }

        public string PayitemDisplay { get; set; }

        public PayItem ConduitPayItem { get; set; }

        public double StripeLength { get; set; }

        public double SkipLength { get; set; }

        private double GatLengthFromAdhocs(string name, PayItem payitem)
        {
            if (payitem.attributes.adhoc == null)
                return 0;
            if (payitem.attributes.adhoc.Length < 1)
                return 0;

            foreach (Adhoc adhoc in payitem.attributes.adhoc)
            {
                if (adhoc.Name.Replace("\"", "").ToLower() == name)
                    return Convert.ToDouble(adhoc.Value.Replace("\"", ""));
            }
            return 0;
        }

        private double GetLengthFromDescription(string name, PayItem payitem)
        {
            string text = payitem.attributes.Description;
            // Matches the first pair of one- to three-digit numbers joined by a slash, e.g.
            // "Broken 10/30 White" gives stripe 10 and skip 30, while "1234/56" fails the word
            // boundaries and yields 0.
            Regex regex = new Regex(@"\b(?<stripe>\d{1,3})\/(?<skip>\d{1,3})\b");
            Match match = regex.Match(text);
            if (!match.Success)
                return 0;

            if (match.Groups.Count > 1)
            {
                return Convert.ToDouble(match.Groups[name].Value);
            }
            else
                return 0;
        }

        /// <summary>
        /// Any "solid" in the description, without "broken", leaves both lengths 0. The description is read only when
        /// the adhocs give both values under 0.00001, so a single adhoc value prevents the
        /// description lookup.
        /// </summary>
        private void ParsePayItem(PayItem payitem)
        {
            StripeLength = 0;
            SkipLength = 0;

            if (payitem.attributes.Description.ToLower().Contains("solid") && !payitem.attributes.Description.ToLower().Contains("broken"))
                return;

            StripeLength = GatLengthFromAdhocs("stripe", payitem);
            SkipLength = GatLengthFromAdhocs("skip", payitem);

            if (StripeLength < 0.00001 && SkipLength < 0.00001)
            {
                StripeLength = GetLengthFromDescription("stripe", payitem);
                SkipLength = GetLengthFromDescription("skip", payitem);
            }
        }

        /// <summary>
        /// Linear search by exact, case-sensitive match on PayitemDisplay; returns the first hit or
        /// null.
        /// </summary>
        public static Conduits GetPavementMarkingFromName(List<Conduits> markings, string name)
        {
            foreach (Conduits conduit in markings)
            {
                if (conduit.PayitemDisplay.Equals(name))
                    return conduit;
            }
            return null;
        }
    }
}
