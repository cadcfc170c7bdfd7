/*
 * Wraps a pay item and works out the stripe and skip lengths of a dashed marking from it. The
 * constructor builds a display string from the item's id and description, then parses the lengths.
 * A description with "solid" and no "broken" keeps both lengths at zero. Otherwise adhoc
 * attributes named stripe and skip are tried first, and the first "n/n" pair in the description is
 * used if both come out near zero. A static lookup finds an instance by its display string.
 */
namespace PlaceBlockGroup
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text.RegularExpressions;
    using Common;
    using Bentley.Interop.MicroStationDGN;
    using Bentley.MstnPlatformNET.InteropServices;

    public class Conduits
    {
        public Conduits()
        {
        }

        public Conduits(PayItem payitem)
        {
            this.ConduitPayItem = payitem;
            // Id 7 with description "A" gives "7-A", the exact text GetPavementMarkingFromName
            // compares against.
            this.PayitemDisplay = payitem.attributes.Id + "-" + payitem.attributes.Description;
            this.ParsePayItem(payitem);
        }

        public string PayitemDisplay { get; set; }

        public PayItem ConduitPayItem { get; set; }

        public double StripeLength { get; set; }

        public double SkipLength { get; set; }

        private double GatLengthFromAdhocs(string name, PayItem payitem) 
        {

            if (payitem.attributes.adhoc == null) return 0;
            if (payitem.attributes.adhoc.Length < 1) return 0;
            foreach (var adhoc in payitem.attributes.adhoc) 
            {
                if (adhoc.Name.Replace("\"", "").ToLower() == name) 
                {
                    return System.Convert.ToDouble(adhoc.Value.Replace("\"", ""));
                } 
            }
            return 0;
        }

        

        private double GetLengthFromDescription(string name, PayItem payitem)
        {
            string description = payitem.attributes.Description;
            // Takes one to three digits on each side of a slash, so "10/30" gives stripe 10 and
            // skip 30.
            Regex skipstripe = new Regex(@"\b(?<stripe>\d{1,3})\/(?<skip>\d{1,3})\b");
            Match match = skipstripe.Match(description);
            if (!match.Success) return 0;
            if (match.Groups.Count > 1)
            {

                return System.Convert.ToDouble(match.Groups[name].Value);
            }

            return 0;
        }


        private void ParsePayItem(PayItem payitem)
        {
            StripeLength = 0;
            SkipLength = 0;
            // A solid marking has no gaps, so both lengths stay zero; one also broken has them.
            if (payitem.attributes.Description.ToLower().Contains("solid") && !payitem.attributes.Description.ToLower().Contains("broken")) return;
            StripeLength = GatLengthFromAdhocs("stripe",payitem);
            SkipLength = GatLengthFromAdhocs("skip",payitem);
            // Both must be near zero for the fallback, so a single adhoc value leaves the other
            // length at zero.
            if (StripeLength < 0.00001 && SkipLength < 0.00001)
            {
                StripeLength = GetLengthFromDescription("stripe", payitem);
                SkipLength = GetLengthFromDescription("skip", payitem);
            }
        }

        public static Conduits GetPavementMarkingFromName(List<Conduits> markings, string name) 
        {
            foreach (var mark in markings) 
            {
                // The match is exact and case-sensitive, and null is returned when nothing
                // matches.
                if (mark.PayitemDisplay.Equals(name)) 
                {
                    return mark;
                }
            }
            return null;
        }


    }
}
