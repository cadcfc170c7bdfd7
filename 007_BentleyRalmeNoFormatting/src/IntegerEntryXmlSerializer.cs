/*
 * Turns integer entries to and from text, then back into a value and a frozen flag by splitting on
 * commas. The number is written in invariant-culture digits plus a shared compatibility suffix.
 */
using System;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using System.Globalization;

namespace Bentley.RalmeNo.Formatting
{
    class IntegerEntryXmlSerializer : IXmlSerializer
    {
        #region IXmlSerializer implementation
        public object Deserialize(object oldValue, string xml)
        {
            // With fewer than two fields the entry is 0 and not frozen; otherwise the first field
            // must be a valid Int32 and the second a bool, so "2147483648" (overflow) or "abc"
            // throws.
            string[] values = xml.Split(new[] { ',' });
            int value = 0;
            bool isFrozen = false;
            if (values.Length > 1)
            {
                value = Convert.ToInt32(values[0], CultureInfo.InvariantCulture);
                isFrozen = bool.Parse(values[1]);
            }
            return new IntegerEntry(value, isFrozen);

        }

        public string Serialize(object value)
        {
            IntegerEntry entry = value as IntegerEntry;
            IECStructValue sValue = value as IECStructValue;

            if (entry != null)
            {
                // ToString here uses the invariant culture, the same culture that reading
                // uses.
                return entry.Value.ToString(CultureInfo.InvariantCulture) + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
            }
            else if (sValue != null)
            {
                // Struct values write the Value member's own string form rather than a
                // culture-formatted number.
                return sValue["Value"].StringValue + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
            }

            return string.Empty;
        }
        #endregion
    }
}
