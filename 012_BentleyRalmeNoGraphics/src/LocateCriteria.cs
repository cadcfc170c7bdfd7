namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Criteria to locate elements include only element types
    /// </summary>
    public class LocateCriteria
        {
        /// <summary>
        /// Defaults to the enum's zero value until it is set.
        /// </summary>
        private ElementTypes m_types;

        /// <summary>
        /// Constructor
        /// </summary>
        public LocateCriteria ()
            {
            }

        /// <summary>
        /// Return the element types in the criteria
        /// </summary>
        public ElementTypes ElementTypes
            {
            get { return this.m_types; }
            set { this.m_types = value; }
            }
        }
    }
