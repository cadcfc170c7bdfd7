using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.GeometryNET;
using Bentley.GeoCoordinatesNET;
using Bentley.ECObjects.Schema;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Holds the image coordinate system of a DTM and reprojects DTM points from it into a target
    /// coordinate system.
    /// </summary>
    public class DTMGeographicCoordinateSystem : Entity
    {
        #region private fields

        // Indicates that the DTM has been modified
        // New surfaces with an image GCS should default to the current DTM image GCS being set as fixed
        bool m_newSurface = false;

        // True if the image GCS is fixed and cannot be changed (if a GCS is already defined and (for existing DTMs) has been fixed already at this stage)
        bool m_imageGCSFixed = false;

        // True if the image GCS is defined for the DTM
        bool m_imageGCSDefined = false;

        // GCS of the image (if there is one). May be null for 'artistic' DTMs
        BaseGCS m_imageCoordinateSystem = null;

        string m_imageCoordinateSystemName = null;

        string m_imageCoordinateWKT = null;
        #endregion

        #region constructors
        /// <summary>
        /// A non-null system supplied at creation is marked both defined and fixed.
        /// </summary>
        internal DTMGeographicCoordinateSystem(BaseGCS imageCoordinateSystem)
        {
            m_imageCoordinateSystem = imageCoordinateSystem;

            if (m_imageCoordinateSystem != null)
            {
                m_imageGCSFixed = true;
                m_imageGCSDefined = true;
            }
        }
        /// <summary>
        /// Rebuilds the coordinate system from the stored name and WKT after deserialization;
        /// without a name the system stays null.
        /// </summary>
        void Initialize()
        {
            //Instance just deserialized
            if (!string.IsNullOrEmpty(m_imageCoordinateSystemName))
                m_imageCoordinateSystem = GCSUtils.From(m_imageCoordinateSystemName, m_imageCoordinateWKT);
            m_imageGCSDefined = m_imageCoordinateSystem != null;
        }
        protected DTMGeographicCoordinateSystem()
        {

        }

        internal static DTMGeographicCoordinateSystem Create()
        {
            return new DTMGeographicCoordinateSystem();
        }
        #endregion

        /// <summary>
        /// Lazy getter: a null system triggers Initialize, so a deserialized instance resolves its
        /// GCS on first read.
        /// </summary>
        public BaseGCS ImageCoordinateSystem
        {
            get
            {
                if (m_imageCoordinateSystem == null)
                    Initialize();
                return m_imageCoordinateSystem;
            }
            set
            {
                // The setter keeps the defined flag and the stored name in step; clearing the
                // system stores an empty name, not null.
                m_imageCoordinateSystem = value;
                m_imageGCSDefined = (null != m_imageCoordinateSystem);
                if (m_imageGCSDefined) m_imageCoordinateSystemName = m_imageCoordinateSystem.Name;
                else m_imageCoordinateSystemName = string.Empty;
            }
        }

        public string ImageCoordinateSystemName
        {
            get { return ImageCoordinateSystem?.Name; }
            internal set { m_imageCoordinateSystemName = value; }
        }

        public string ImageCoordinateWKT
        {
            get
            {
                // Reading the property refreshes the cached WKT from the live system; without a
                // system the last stored value is returned.
                if (ImageCoordinateSystem != null)
                    ImageCoordinateSystem.GetWellKnownText(out m_imageCoordinateWKT, BaseGCS.WellKnownTextFlavor.Unknown, false);
                return m_imageCoordinateWKT;
            }
            internal set { m_imageCoordinateWKT = value; }
        }

        public string ImageCoordinateDescription { get { return (ImageCoordinateSystem == null) ? "" : ImageCoordinateSystem.Description; } }

        public string ImageCoordinateUnits { get { return (ImageCoordinateSystem == null) ? "" : ImageCoordinateSystem.Units; } }

        public bool ImageCoordinateFixed { get { return m_imageGCSFixed; } }

        public bool ImageCoordinateDefined { get { return m_imageGCSDefined; } }

        internal bool NewSurface { get { return m_newSurface; } set { m_newSurface = value; } }

        /// <summary>
        /// Reprojects every point of the imported DTM through a callback; nothing happens when
        /// either system or the DTM is missing, or when the systems are equivalent.
        /// </summary>
        internal void CheckGeographicCoordinateSystems(DTM importedDTM, BaseGCS targetCoordinateSystem)
        {
            if (null != importedDTM && null != ImageCoordinateSystem && null != targetCoordinateSystem)
            {
                // For geodetic systems the elevation is not converted, whereas the elevation is converted for a projected co-ordinate system.
                bool bImageIsLatLong = IsLatLongGCS(m_imageCoordinateSystem);
                bool bTargetIsLatLong = IsLatLongGCS(targetCoordinateSystem);

                // Check to ensure that image transforms are not attempted if they are not necessary.
                if (!m_imageCoordinateSystem.IsEquivalent(targetCoordinateSystem))
                {
                    // The callback transforms the point array in place and returns true so the DTM
                    // keeps the changed points.
                    DTMTransformCallbackDelegate imageTransform = delegate (DPoint3d[] imagePoints, object arg)
                    {
                        for (int i = 0; i < imagePoints.Length; ++i)
                            DoTransform(ref imagePoints[i], bImageIsLatLong, bTargetIsLatLong, targetCoordinateSystem);
                        return true;
                    };
                    importedDTM.TransformPointsUsingCallback(imageTransform, null);
                }
            }
        }
        internal bool TransformPoints(DPoint3d[] imagePoints, BaseGCS targetCoordinateSystem)
        {
            if (null != imagePoints && null != ImageCoordinateSystem && null != targetCoordinateSystem)
            {
                // Check to ensure that image transforms are not attempted if they are not necessary.
                if (!m_imageCoordinateSystem.IsEquivalent(targetCoordinateSystem))
                {
                    // For geodetic systems the elevation is not converted, whereas the elevation is converted for a projected co-ordinate system.
                    bool bImageIsLatLong = IsLatLongGCS(m_imageCoordinateSystem);
                    bool bTargetIsLatLong = IsLatLongGCS(targetCoordinateSystem);

                    for (int i = 0; i < imagePoints.Length; ++i)
                        DoTransform(ref imagePoints[i], bImageIsLatLong, bTargetIsLatLong, targetCoordinateSystem);
                    return true;
                }
            }
            return false;
        }
        internal void TransformPoint(ref DPoint3d imagePoint, BaseGCS targetCoordinateSystem)
        {
            if (null != ImageCoordinateSystem && null != targetCoordinateSystem)
            {
                // Check to ensure that image transforms are not attempted if they are not necessary.
                if (!m_imageCoordinateSystem.IsEquivalent(targetCoordinateSystem))
                {
                    // For geodetic systems the elevation is not converted, whereas the elevation is converted for a projected co-ordinate system.
                    bool bImageIsLatLong = IsLatLongGCS(m_imageCoordinateSystem);
                    bool bTargetIsLatLong = IsLatLongGCS(targetCoordinateSystem);
                    DoTransform(ref imagePoint, bImageIsLatLong, bTargetIsLatLong, targetCoordinateSystem);
                }
            }
        }

        /// <summary>
        /// Three steps: image coordinates to latitude/longitude, then a datum shift to the target
        /// system, then to target coordinates; any nonzero status from the GCS library throws
        /// InvalidOperationException.
        /// </summary>
        private void DoTransform(ref DPoint3d imagePoint, bool imageIsLatLong, bool targetIsLatLong, BaseGCS targetCoordinateSystem)
        {
            DPoint3d imagePointWithTargetElevation = new DPoint3d();

            // Image co-ordinates should be converted to geographic co-ordinates
            GeoPoint latLongPoint = new GeoPoint();
            // For a lat/long image the point is read as X = longitude, Y = latitude, Z =
            // elevation, matching the order written back below.
            if (imageIsLatLong)
                latLongPoint = new GeoPoint(imagePoint.X, imagePoint.Y, imagePoint.Z);
            else
            {
                if (m_imageCoordinateSystem.LatLongFromCartesian(ref latLongPoint, ref imagePoint) != 0)
                    throw new System.InvalidOperationException();
            }

            // Geographic co-ordinates should be transformed to source co-ordinate system
            GeoPoint transformedLatLongPoint = new GeoPoint();
            if (0 != m_imageCoordinateSystem.LatLongFromLatLong(ref transformedLatLongPoint, ref latLongPoint, targetCoordinateSystem))
                throw new System.InvalidOperationException();

            // Represent the transformed-point in the source co-ordinate system
            if (targetIsLatLong)
                imagePointWithTargetElevation = new DPoint3d(transformedLatLongPoint.Longitude, transformedLatLongPoint.Latitude, transformedLatLongPoint.Elevation);
            else
            {
                if (0 != targetCoordinateSystem.CartesianFromLatLong(ref imagePointWithTargetElevation, ref transformedLatLongPoint))
                    throw new System.InvalidOperationException();
            }
            // The point is overwritten only after every step has succeeded, so a throw leaves the
            // caller's point unchanged.
            imagePoint = imagePointWithTargetElevation;
        }
        /// <summary>
        /// A lat/long system is recognised by the Unity projection code.
        /// </summary>
        private static bool IsLatLongGCS(BaseGCS coordinateSystem)
        {
            return (coordinateSystem.ProjectionCode == BaseGCS.ProjectionCodeValue.Unity);
        }
    }
}
