/*
 * Turns file-system entries to and from a comma-separated text form and back into a path and a
 * frozen flag. The path is written as base64 of its UTF-16 bytes, followed by a shared
 * compatibility suffix.
 */
using System;
using System.Text;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
{
    class FileSystemEntryXmlSerializer : IXmlSerializer
    {
        #region IXmlSerializer implementation
        public object Deserialize(object oldValue, string xml)
        {
            // Base64 text never contains a comma, so splitting on commas cannot cut the encoded
            // path; with fewer than two fields the result is an empty, unfrozen entry, and
            // otherwise the second field must parse as a bool.
            string[] values = xml.Split(new [] { ',' });
            string path = string.Empty;
            bool isFrozen = false;
            if (values.Length > 1)
            {
                path = Encoding.Unicode.GetString(Convert.FromBase64String(values[0]));
                isFrozen = bool.Parse(values[1]);
            }
            return new FileSystemEntry(path,isFrozen);

        }

        public string Serialize(object value)
        {
            // The as-cast succeeds only for FileSystemEntry objects; any other string entry gives
            // null here and falls through to the struct check.
            StringEntry entry = value as FileSystemEntry;
            IECStructValue sValue = value as IECStructValue;

            if (entry != null)
            {
                return Convert.ToBase64String(Encoding.Unicode.GetBytes(entry.Value)) + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
            }
            else if (sValue != null)
            {
                // A struct value is written as UTF-16 bytes and base64, like the entry branch.
                return Convert.ToBase64String(Encoding.Unicode.GetBytes(sValue["Value"].StringValue ?? string.Empty)) + XmlSerializerAttribute.ObsoletedIsFrozenSerializationCompatibilityString;
            }

            return string.Empty;
        }
        #endregion
    }
}
