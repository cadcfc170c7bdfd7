using System;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Object that contains information for displaying the position settings traverse. 
    /// </summary>
    public class PositionSettings
    {
        #region Private Variables

        /// <summary>
        /// These entries are not created in the constructor, so all three are null on a new
        /// instance until assigned.
        /// </summary>
        private DistanceEntry m_interval;
        /// <summary>
        /// Offset uses the signed entry type so it can fall on either side. Interval and height use
        /// the plain distance entry.
        /// </summary>
        private SignedDistanceEntry m_offset;
        private DistanceEntry m_height;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public PositionSettings()
        {
           
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the Interval
        /// </summary>
        public DistanceEntry Interval
        {
            get { return m_interval; }
            set { m_interval = value; }
        }

        /// <summary>
        /// Gets or sets the Offset
        /// </summary>
        public SignedDistanceEntry Offset
        {
            get { return m_offset; }
            set { m_offset = value; }
        }

        /// <summary>
        /// Gets or sets the Height
        /// </summary>
        public DistanceEntry Height
        {
            get { return m_height; }
            set { m_height = value; }
        }

        #endregion
    }
}
