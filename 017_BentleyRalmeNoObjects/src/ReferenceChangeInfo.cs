namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Describes a change of a reference attachment.
    /// </summary>
    public class ReferenceChangeInfo
        {
        /// <summary>
        /// Only set inside the assembly, by the reference-attach constructor of ObjectChangeInfo.
        /// </summary>
        public ReferenceAttachOperation ChangeType { get; internal set; }
        }
    }
