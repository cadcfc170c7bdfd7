using System;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Information about an snapping action.
    /// </summary>
    [Obsolete("SnapInfo is obsolete, please use SnapPointInfo as parameter in snapping callback functions.")]
    public class SnapInfo
    {
        /// <summary>
        /// The three fields are set only in the constructor, so an instance does not change after
        /// it is made.
        /// </summary>
        private DPoint3d m_coordinates;

        /// <summary>
        /// Coordinates of the snap in 3d
        /// </summary>
        public DPoint3d Coordinates
        {
            get
            {
                return m_coordinates;
            }
        }

        /// <summary>
        /// Holds a key rather than the entity, which SnapPointInfo carries directly.
        /// </summary>
        private ObjectKey m_target;

        /// <summary>
        /// The  snapped <c>IFeatureDefinition</c> object
        /// </summary>
        public ObjectKey Target
        {
            get
            {
                return m_target;
            }
        }

        private ObjectKey m_space;

        /// <summary>
        /// The geometry container (<c>GeometricSpace</c>) 
        /// </summary>
        public ObjectKey Space
        {
            get
            {
                return m_space;
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="coordinates"></param>
        /// <param name="target"></param>
        /// <param name="space"></param>
        public SnapInfo(DPoint3d coordinates, ObjectKey target, ObjectKey space)
        {
            m_coordinates = coordinates;
            m_target = target;
            m_space = space;
        }
    }

    /// <summary>
    /// Information about an snapping action.
    /// </summary>
    public class SnapPointInfo
    {
        /// <summary>
        /// Set only in the constructor; the class exposes no setters.
        /// </summary>
        private DPoint3d m_coordinates;

        /// <summary>
        /// Coordinates of the snap in 3d
        /// </summary>
        public DPoint3d Coordinates
        {
            get
            {
                return m_coordinates;
            }
        }

        /// <summary>
        /// Holds the entity object itself, whereas the obsolete SnapInfo holds only an ObjectKey.
        /// </summary>
        private LinearEntity2d m_target;

        /// <summary>
        /// The  snapped <c>IFeatureDefinition</c> object
        /// </summary>
        public LinearEntity2d Target
        {
            get
            {
                return m_target;
            }
        }

        private GeometricSpace m_space;

        /// <summary>
        /// The geometry container (<c>GeometricSpace</c>) 
        /// </summary>
        public GeometricSpace Space
        {
            get
            {
                return m_space;
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="coordinates"></param>
        /// <param name="target"></param>
        /// <param name="space"></param>
        public SnapPointInfo(DPoint3d coordinates, LinearEntity2d target, GeometricSpace space)
        {
            // Values are stored as given, with no null checks on the target or the space.
            m_coordinates = coordinates;
            m_target = target;
            m_space = space;
        }
    }
}
