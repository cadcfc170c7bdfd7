using System.Xml.Serialization;

namespace Common
{
    /// <summary>
    /// One adhoc entry of a pay item in the pay item database; every field is kept as text,
    /// including Locked.
    /// </summary>
    public class Adhoc
    {
        /// <summary>
        /// The name of the adhoc. For example "Owner"
        /// </summary>
        public string Name { get; set; }


        /// <summary>
        /// Adhoc type. For example, TEXT
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Adhoc subtype. For example, Input
        /// </summary>
        public string sType { get; set; }

        /// <summary>
        /// Is the adhoc locked?
        /// </summary>
        public string Locked { get; set; }

        /// <summary>
        /// The adhoc's value.
        /// </summary>
        public string Value { get; set; }
    }
}
