/*
 * Defines the classes XmlSerializer maps a pay item database onto. Categories nest to any depth,
 * and each pay item holds attributes and an array of Adhoc name and value entries. Conduits wraps
 * one chosen PayItem, builds the text shown for it and derives stripe and skip lengths. It takes
 * those lengths from Adhoc entries named stripe and skip and falls back to a number/number pair in
 * the description. GetPavementMarkingFromName finds a Conduits in a list by that display text.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

namespace DalvoLor
{
    #region "payitemdatabase"
    [XmlRootAttribute("PayitemDatabase")]
    [Serializable()]
    public class PayitemDatabase
    {
        /// <summary>
        /// Each Category is a repeated element directly under the root, with no wrapping element.
        /// </summary>
        [System.Xml.Serialization.XmlElement("Category")]
        public List<Category> Categories { get; set; }
    }
    
    public class Category
    {
        [System.Xml.Serialization.XmlAttribute()]
        public string Title { get; set; }
        [System.Xml.Serialization.XmlAttribute()]
        public string Icon { get; set; }
        [System.Xml.Serialization.XmlAttribute()]
        public string Description { get; set; }
        /// <summary>
        /// Uses the same element name as the root list, so categories nest recursively.
        /// </summary>
        [System.Xml.Serialization.XmlElement("Category")]
        public List<Category> Categories { get; set; }
        [System.Xml.Serialization.XmlElement("PayItem")]
        public List<PayItem> PayItems { get; set; }

    }

    public class PayItem
    {
        [System.Xml.Serialization.XmlAttribute()]
        public string Icon { get; set; }
        [System.Xml.Serialization.XmlElement("Attributes")]
        public Attributes attributes { get; set; }
    }

    public class Attributes
    {
        public string Id { get; set; }
        public string Description { get; set; }
        public string Layer { get; set; }
        public string ComputeMethod { get; set; }
        public string ComputeMethodType { get; set; }
        public string Design { get; set; }
        
        /// <summary>
        /// Read from an Adhocs wrapping element whose children are Adhoc elements.
        /// </summary>
        [XmlArray("Adhocs"),
         XmlArrayItem("Adhoc")]
        public Adhoc[] adhoc { get; set; }
        public string QuantityFactor { get; set; }
    }

    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }
    }
    
    public class Adhoc
    {
        public string Name { get; set; }
        public string Type { get; set; }
        public string sType { get; set; }
        public string Locked { get; set; }
        public string Value { get; set; }
    }
    #endregion
    /// <summary>
    /// Contains Conduits class logic.  This class contains the PayItem along with derived information.
    /// </summary>
    public class Conduits
    {
        public Conduits()
        {
        }
        /// <summary>
        /// payitem.attributes and its Description must be non-null, since both are dereferenced
        /// here and in ParsePayItem. For Id 630 and Description Conduit 2 in, PayitemDisplay
        /// becomes 630-Conduit 2 in.
        /// </summary>
        public Conduits(PayItem payitem)
        {
            ConduitPayItem = payitem;
            PayitemDisplay = payitem.attributes.Id + "-" + payitem.attributes.Description;
            ParsePayItem(payitem);

        }
        #region "properties, fields, delegates"
        public string PayitemDisplay { get; set; }
        public PayItem ConduitPayItem { get; set; }
        public double StripeLength { get; set; }
        public double SkipLength { get; set; }

        #endregion

        #region "private methods"
        /// <summary>
        /// Strips quotes from each Adhoc name, lowercases it and compares it with name, which
        /// callers pass in lowercase, then returns the first match's value as a double. An Adhoc
        /// named "Stripe" with value "10" yields 10, and a value that is not numeric throws
        /// FormatException.
        /// </summary>
        double GatLengthFromAdhocs(string name, PayItem payitem)
        {
            if (payitem.attributes.adhoc == null) return 0;
            if (payitem.attributes.adhoc.Length < 1) return 0;
            foreach (Adhoc adhoc in payitem.attributes.adhoc)
            {
                if (adhoc.Name.Replace("\"", "").ToLower() == name)
                    return Convert.ToDouble(adhoc.Value.Replace("\"", ""));
            }
            
            return 0;
        }
        double GetLengthFromDescription(string name,PayItem payitem)
        {
            string description = payitem.attributes.Description;
            // Matches one to three digits, a slash and one to three digits as whole words, and
            // takes the first such pair. In a description such as Broken 10/30, stripe is 10 and
            // skip is 30.
            Regex pattern = new Regex(@"\b(?<stripe>\d{1,3})\/(?<skip>\d{1,3})\b");
            Match match = pattern.Match(description);
            if (!match.Success) return 0;
            if (match.Groups.Count > 1) return Convert.ToDouble(match.Groups[name].Value);
            return 0;
        }
        void ParsePayItem(PayItem payitem)
        {
            //iterate through parameters
            StripeLength = 0;
            SkipLength = 0;
            // Solid descriptions, unless also broken, keep both lengths at 0.
            if (payitem.attributes.Description.ToLower().Contains("solid") && !payitem.attributes.Description.ToLower().Contains("broken")) return;
            StripeLength = GatLengthFromAdhocs("stripe", payitem);
            SkipLength = GatLengthFromAdhocs("skip", payitem);
            // The description is read only when both Adhoc lengths are near zero. An Adhoc stripe
            // of 10 with no skip entry therefore leaves skip at 0.
            if (StripeLength < 1e-5 && SkipLength < 1e-5)
            {
                StripeLength =GetLengthFromDescription("stripe", payitem);
                SkipLength = GetLengthFromDescription("skip", payitem);
            }
        }
        #endregion

        #region "public static methods"
        /// <summary>
        /// Linear, case-sensitive search for the first entry whose PayitemDisplay equals name
        /// exactly; returns null when none matches.
        /// </summary>
        public static Conduits GetPavementMarkingFromName(List<Conduits> markings, string name)
        {
            foreach (Conduits pm in markings)
            {
                if (pm.PayitemDisplay.Equals(name)) return pm;
            }
            return null;
        }
        #endregion
    }
}
