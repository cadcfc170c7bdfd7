using System;
using System.Runtime.InteropServices;

using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;
using System.Linq;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// An entity representing a single XS cut point.
    /// </summary>
    public class XSCutPoint
    {
        // For Managed objects that need to live past the end of the calling
        // function, copy from the unmanaged version to the managed one.
        #region Private Members
        private DPoint2d m_point;
        /// <summary>
        /// These fields are never assigned in this class, so every property below returns the
        /// default value: null for strings, false for bools and zeros for points.
        /// </summary>
        private DPoint3d m_planPoint;
        private String m_pointName;
        private String m_pointFeatName;
        private String m_corridorName;
        private bool m_isTop;
        private bool m_isBottom;
        private String m_alternateSurface;
        #endregion
        /// <summary>
        /// Gets the point in the cross section where intersection occurred.
        /// </summary>
        public DPoint2d Point
        {
            // Returns a copy of the struct, so changing the result does not change this point.
            get { return m_point; }
        }
        /// <summary>
        /// Gets the point in plan view where the cut point intersection occurs.
        /// </summary>
        public DPoint3d PointOnPlan
        {
            get { return m_planPoint; }
        }
        /// <summary>
        /// Gets the ID of the link at this point, or an empty 
        /// string if no link is feasible at the cross section point.
        /// </summary>
        public String PointName
        {
            get { return m_pointName; }
        }
        /// <summary>
        /// Gets the ID of the link at this point, or an empty 
        /// string if no link is feasible at the cross section point.
        /// </summary>
        public String PointFeatureName
        {
            get { return m_pointFeatName; }
        }
        /// <summary>
        /// Gets the name of the corridor that created this point. This is used for profile controls
        /// that always belong to a single corridor, as opposed to terrain models, which can be 
        /// used by multiple (or no) corridors..
        /// </summary>
        public String CorridorName
        {
            get { return m_corridorName; }
        }
        /// <summary>
        /// Gets a value indicating if this object has a top link.
        /// </summary>
        /// <value>true if this cross section point is the top link point; false otherwise.</value>
        public bool IsTop
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_isTop; }
        }

        /// <summary>
        /// Gets a value indicating if this object has a bottom link.
        /// </summary>
        /// <value>true if this cross section point is the bottom link point; false otherwise.</value>
        public bool IsBottom
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_isBottom; }
        }
        /// <summary>
        /// Gets the name of the alternate surface that is 
        /// bound to the link for which the intersection point is created.
        /// </summary>
        public String AlternateSurface
        {
            get { return m_alternateSurface; }
        }
    }
}
