/*
 * Rebuilds a BoolEntry from comma-separated text and writes one back out. Deserialize reads a
 * value and a default flag. Serialize writes only the value, from either a BoolEntry or a struct's
 * "Value" member, followed by a fixed compatibility suffix.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using System;
using System.Globalization;

namespace Bentley.RalmeNo.Formatting
    {
    class BoolEntryXmlSerializer : IXmlSerializer
        {
        public object Deserialize (object oldValue, string xml)
            {
            string[] parts = xml.Split (',');
            bool bValue = false;
            bool bDefault = false;
            // With fewer than two parts, both flags stay false. For example, "True,False" gives
            // BoolEntry(true, false).
            if (parts.Length > 1)
                {
                bValue = Convert.ToBoolean (parts[0], CultureInfo.InvariantCulture);
                // bool.Parse throws when this part is not a boolean word.
                bDefault = bool.Parse (parts[1]);
                }

            return new BoolEntry (bValue, bDefault);
            }

        public string Serialize (object value)
            {
            if (value is BoolEntry boolEntry)
                {
                return boolEntry.Value.ToString () + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
                }
            if (value is IECStructValue structValue)
                {
                return structValue["Value"].StringValue + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
                }

            // Any other type serializes to an empty string.
            return string.Empty;
            }
        }
    }
