/*
 * Turns string entries to and from text, then back into text and a frozen flag by splitting on
 * commas. The text is written as base64 of its UTF-16 bytes plus a shared compatibility suffix.
 */
using System;
using System.Text;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
{
    class StringEntryXmlSerializer : IXmlSerializer
    {
        #region IXmlSerializer implementation
        public object Deserialize(object oldValue, string xml)
        {
            // Base64 never contains a comma, so the split cannot break the text; fewer than two
            // fields gives empty, unfrozen text, and otherwise the second field must parse as a
            // bool.
            string[] values = xml.Split(new [] { ',' });
            string text = string.Empty;
            bool isFrozen = false;
            if (values.Length > 1)
            {
                text = Encoding.Unicode.GetString(Convert.FromBase64String(values[0]));
                isFrozen = bool.Parse(values[1]);
            }
            return new StringEntry(text,isFrozen);

        }

        public string Serialize(object value)
        {
            StringEntry entry = value as StringEntry;
            IECStructValue sValue = value as IECStructValue;

            if (entry != null)
            {
                return Convert.ToBase64String(Encoding.Unicode.GetBytes(entry.Value)) + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
            }
            else if (sValue != null)
            {
                string v;
                // A Value that cannot be read as a string becomes empty text; empty text encodes
                // to an empty base64 field, which reads back as "".
                if (!sValue["Value"].TryGetStringValue(out v))
                    v = string.Empty;
                return Convert.ToBase64String(Encoding.Unicode.GetBytes(v)) + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
            }

            return string.Empty;
        }
        #endregion
    }
}
