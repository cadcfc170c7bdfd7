using Bentley.RalmeNo.Objects.DomainModel;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.Logging;
using Bentley.TerrainModelNET;
using System.Xml.Serialization;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A holder for a PointEntry that is not null only when IsValid is true
    ///  Used for keeping a valid PointEntry passed by the controller
    /// </summary>
    public class ValidablePointEntryHolder : PointEntryHolder
    {
        /// <summary>
        /// Defaults to false, so a newly created holder hides its entry until IsValid is set to
        /// true.
        /// </summary>
        private bool m_isValid;

        /// <summary>
        /// Constructor
        /// </summary>
        ///<param name="controller">Controller to which we use the service</param>
        protected ValidablePointEntryHolder(GeometricRuleController controller) : base(controller, false)
        {
        }

        /// <summary>
        /// Keep a valid flag
        /// </summary>
        public bool IsValid
        {
            get { return m_isValid; }
            set { m_isValid = value; }
        }

        /// <summary>
        /// Get the entry if is valid <see cref="IsValid"/>, otherwise return null
        /// </summary>
        internal PointEntry EntryIfValid
        {
            get
            {
                // Returns null whenever the flag is false, even if Entry is set.
                if (!m_isValid)
                    return null;

                return this.Entry;
            }
        }

        /// <summary>
        /// Only a null reference is replaced. An existing holder is kept as it is, even if it was
        /// built with a different controller.
        /// </summary>
        internal static void CreateIfUndefined(ref ValidablePointEntryHolder holder, GeometricRuleController controller)
        {
            if (holder == null)
                holder = new ValidablePointEntryHolder(controller);
        }
    }
}
