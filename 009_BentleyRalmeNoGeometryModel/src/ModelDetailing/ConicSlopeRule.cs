/*
 * Builds and maintains the mesh of a conic slope. Its apex stands above the plan intersection of
 * two reference lines, and its rim sweeps a set angle from a point on the first line, at height
 * over base slope rate, to a side point at height over side slope rate. The constructor registers
 * references and entries, creates the ConicSlopeEntity and builds its first mesh. Set*, Update*
 * and Evaluate share the fields m_points, m_axisLong and m_axisShort: they recompute them and move
 * the reference points. Evaluate then rebuilds either a triangle fan from the apex or, for a
 * frustum, a top cap with quadrilateral sides.
 */
using System; 
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.TerrainModelNET;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.GraphicalFilters;
using Bentley.RalmeNo.TMGraphicalFilters;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Helper = Bentley.RalmeNo.LinearGeometry.Helper;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
	/// <summary>
	/// Rule that holds one ConicSlopeEntity as its mandatory owned target and recomputes it from
	/// its reference entities. Angle and AngleInterval hold degrees; each computation first
	/// re-derives the radian fields m_angle and m_angleInterval from them, and UpdateCslopeParams
	/// writes the radians back as degrees before a mesh is built.
	/// </summary>
	public class ConicSlopeRule : EnhancedRule
    {
        /// <summary>
        /// Keys, cast to uint, under which the constructor stores the slope, angle, offset and
        /// radius entries and the *Entry properties read them back; numbering starts at 1.
        /// </summary>
        private enum EntryTag
		{
            Angle = 1,
            AngleInterval,
            BaseSlopeRate,
            SideSlopeRate,
            VerticalOffset,
            TopRadiusPrimary
		}

        /// <summary>
        /// Keys for the reference entities. ReferenceProfile holds the profile of whichever line
        /// ElevationType selects at construction. ReferenceDTMEnt is registered only when a terrain
        /// surface is given, so ReferenceDTMSurfaceEntity may be null, and every terrain step then
        /// leaves heights unchanged.
        /// </summary>
        private enum ReferenceTag
		{
            ReferenceLine1 = 1,
            ReferenceLine2,
            ReferenceProfile,
            ReferenceHeight,
            ReferenceBasePt,
            ReferenceSidePt,
            ReferenceAngleL,
            ReferenceDTMEnt
        }
        /// <summary>
        /// Keys for target entities; the constructor registers the conic slope entity under
        /// TargetCslopeEntity as a mandatory owned target.
        /// </summary>
        private enum TargetTag
		{
            TargetPointOrigin = 1,
            TargetPointStart,
            TargetPointEnd,
            TargetCslopeHeight,
            TargetCslopeEntity
        }

        /// <summary>
        /// Chooses the side of the first line that the slope sweeps into: true passes the lateral
        /// offset to GetPointAtDistanceOffset as positive, false as negative.
        /// </summary>
        bool m_isClockWise;
        bool m_isFrustum;
        /// <summary>
        /// When true, stations along the first line are measured backwards from the origin station
        /// (origin minus axis); otherwise forwards (origin plus axis).
        /// </summary>
        bool m_isReverseDir;
        /// <summary>
        /// The same forward or backward choice for the second line, read only when UpdateContrlData
        /// re-measures the angle from that line.
        /// </summary>
        bool m_isReverseDir2;
        /// <summary>
        /// 0 takes the origin height from the first line's profile, 1 from the second line's
        /// profile, 2 from FixedElevation; see CalcaluteCSlopeOriginPoint.
        /// </summary>
        private int m_elevationType;
        /// <summary>
        /// Sweep between the first line and the rim's side end, in radians. Computations need it
        /// strictly positive, and above PI/2 they measure the horizontal part backwards along the
        /// line.
        /// </summary>
        public  double m_angle;
        /// <summary>
        /// Degree value behind Angle; for example 90 here becomes PI/2 in m_angle at the next
        /// recompute.
        /// </summary>
        public double m_angleDisp;
        /// <summary>
        /// Rate along the first line, stored as an absolute value. The outer long axis is height
        /// divided by this rate, so height 6 and rate 1.5 give 4.
        /// </summary>
        public double m_baseSlopeRate;
        /// <summary>
        /// Rate across toward the side end, stored as an absolute value. The outer short axis is
        /// height divided by this rate.
        /// </summary>
        public double m_sideSlopeRate;
        /// <summary>
        /// Apex height: vertical offset, plus top radius times base rate, plus how far the origin
        /// lies above the terrain.
        /// </summary>
        public double m_cslopeHeight;
        /// <summary>
        /// Signed lift applied above the origin height; both the apex and the lifted origin
        /// m_points[6] include it.
        /// </summary>
        public double m_verticalOffset;
        /// <summary>
        /// Frustum top radius along the first line, kept non-negative. Times the base rate it gives
        /// the extra rise to the apex, and SetFrustumHeight treats zero as a full cone.
        /// </summary>
        public double m_topRadiusPrimary;
        /// <summary>
        /// Apex height minus top radius times base rate, or 0 when there is no top radius. Apex
        /// height minus this value sizes the inner axes m_axisLong[1] and m_axisShort[1].
        /// </summary>
        public double m_frustumHeight;
        /// <summary>
        /// Origin height used when ElevationType is 2; types 0 and 1 reset it to 0 once the origin
        /// has been found.
        /// </summary>
        private double m_elevation;
        /// <summary>
        /// Radian step between intermediate rim points; the curve samplers replace zero or less
        /// with 10 degrees.
        /// </summary>
        private double m_angleInterval;
        private double m_angleIntervalDisp;
        /// <summary>
        /// Origin stations: [0] along the first line, [1] along the second, taken from the line
        /// intersection; an intersection distance of 0 leaves the stored value in place.
        /// </summary>
        private double[] m_origOffset = new double[2];
        /// <summary>
        /// Station of the rim start on the first line; it is updated only when the computed station
        /// is positive.
        /// </summary>
        private double m_startOffset;

        /// <summary>
        /// Long semi-axes along the first line: [0] for the outer rim, [1] for the frustum top rim.
        /// [1] is recomputed only while the slope is a frustum.
        /// </summary>
        public double[] m_axisLong = new double[2];
        /// <summary>
        /// Short semi-axes toward the side end: [0] outer, [1] frustum top, written under the same
        /// conditions as m_axisLong.
        /// </summary>
        public double[] m_axisShort = new double[2];

        /// <summary>
        /// Name of the conic slope entity and its mesh, made unique in the surface entity name set
        /// at construction.
        /// </summary>
        private string m_meshName;
        private string m_description;

        public ModelDetailingModel m_mdModel;
        public CivilModel m_civilModel;
        /// <summary>
        /// Set true by the constructor. Evaluate persists the rule, and the DTM boolean and
        /// cut-fill helpers run, only while this is true.
        /// </summary>
        private bool m_boolWithDTM;
        /// <summary>
        /// Becomes true on the first accepted UpdateCSlopeAngle and stays true; rejected calls
        /// return its current value.
        /// </summary>
        private bool m_AngleChanged;

        /// <summary>
        /// Holds the conic slope entity. CSlopeEntity reads and writes through it, so a holder
        /// swapped in via CSlopeHolder changes the entity every method sees.
        /// </summary>
        private IObjectHolder m_referenceCSlopeEntityHolder = new ObjectHolder();


        /// <summary>
        /// Point entity made from the apex m_points[3] and registered as ReferenceHeight.
        /// UpdateCSlopeHeight moves it, and Evaluate rebuilds the mesh when it is edited.
        /// </summary>
        private PointEntity3d m_heightPointEntry;
        /// <summary>
        /// Point entity made from the rim start m_points[1] and registered as ReferenceBasePt;
        /// UpdateBaselineSlopeRate moves it.
        /// </summary>
        private PointEntity3d m_baseLinePointEntry;
        /// <summary>
        /// Point entity made from the rim side end m_points[2] and registered as ReferenceSidePt;
        /// the side rate and angle updates move it.
        /// </summary>
        private PointEntity3d m_sideLinePointEntry;


        /// <summary>
        /// Key points by index: 0 origin on the ground, 1 rim start on the first line, 2 rim end at
        /// the swept angle, 3 apex, 4 frustum top start on the first line, 5 frustum top end at the
        /// swept angle, 6 origin lifted by the vertical offset. The mesh builders read them by
        /// these indexes.
        /// </summary>
        DPoint3d[] m_points = new DPoint3d[7];
        /// <summary>
        /// Mirrors m_points[2] and m_points[5]: the outer and inner side ends.
        /// </summary>
        public DPoint3d[] m_endPoint = new DPoint3d[2];

        /// <summary>
        /// Rim points from GetCurvePoints. That method clears, refills and returns this same list,
        /// so a list it returned changes on the next call.
        /// </summary>
        List<DPoint3d> m_pointList = new List<DPoint3d>();
        /// <summary>
        /// Frustum top rim points from GetFrustumCurvePoints; it is reused the same way as
        /// m_pointList.
        /// </summary>
        List<DPoint3d> m_frustumList = new List<DPoint3d>();

        /// <summary>
        /// Empty construction used by Create; no entries, references or entity are registered.
        /// </summary>
        protected ConicSlopeRule()
        {
        }


        /// <summary>
        /// Registers the rule with the model only; every field keeps its initial value.
        /// </summary>
        public ConicSlopeRule(CivilModel civilModel)
            : base(civilModel)
        {

        }

        /// <summary>
        /// Needs origOffset, axisLong and axisShort with at least two items and points with at
        /// least seven. With ElevationType 0 the primary line, and with 1 the secondary line, is
        /// dereferenced and must not be null.
        /// </summary>
        public ConicSlopeRule(CivilModel civilModel, IObjectSpace objectSpace,
            ModelDetailingModel mdModel, GeometricSpace geomSpace,
            LinearEntity2dInPlan refPrimaryLine, LinearEntity2dInPlan refSecondaryLine,
            IFeatureFactory featureFactory, string namePrefix,
            double[] origOffset,
            double starOffset,
            SignedDistanceEntry verticalOffsetEntry,
            DistanceEntry topRadiusPrimaryEntry,
            double cslopeHeight, double frstumHeight,
            SlopeEntry baseSlopeEntry, SlopeEntry sideSlopeEntry,
            double elevation, int elevationType,
            AngleEntry angleEntry, AngleEntry angleIntervalEntry,
            DPoint3d[] points, double[] axisLong, double[] axisShort,
            bool isReverseDir, bool isReverseDir2, bool isClockWise, bool isFrustum, SurfaceEntity refDTMSurfaceEntity)
            : base(civilModel)

        {

            m_civilModel = civilModel;
            m_mdModel = mdModel;
            m_verticalOffset = verticalOffsetEntry.Value;
            // Taking the absolute value means a negative radius entry gives the same geometry as
            // its positive counterpart.
            m_topRadiusPrimary = Math.Abs(topRadiusPrimaryEntry.Value);
            m_origOffset[0] = origOffset[0];
            m_origOffset[1] = origOffset[1];
            m_startOffset = starOffset;
            m_angle = angleEntry.Value;
            // Radians to degrees: for example 1.5708 radians become 90.
            m_angleDisp = angleEntry.Value * 180.0 / Math.PI;
            m_angleInterval = angleIntervalEntry.Value;
            m_angleIntervalDisp = angleIntervalEntry.Value * 180.0 / Math.PI;
            m_cslopeHeight = cslopeHeight;
            m_frustumHeight = frstumHeight;
            // Absolute rates keep every axis, height divided by rate, non-negative.
            m_baseSlopeRate = Math.Abs(baseSlopeEntry.Value);
            m_sideSlopeRate = Math.Abs(sideSlopeEntry.Value);
            m_elevation = elevation;
            m_isReverseDir = isReverseDir;
            m_isReverseDir2 = isReverseDir2;
            m_isClockWise = isClockWise;
            m_isFrustum = isFrustum;
            m_elevationType = elevationType;            
            // DTM-related persistence in Evaluate is on for every rule built here.
            m_boolWithDTM = true;

            for (int iaxis = 0; iaxis < 2; iaxis++)
            {
                m_axisLong[iaxis] = axisLong[iaxis];
                m_axisShort[iaxis] = axisShort[iaxis];
            }

            // The points must be copied before the point entities below are built from indexes 3,
            // 1 and 2.
            for (int ipoint = 0; ipoint < 7; ipoint++)
            {
                m_points[ipoint] = points[ipoint];
            }

            //Create data points for users to update

            m_heightPointEntry = PointEntity3d.Create(m_points[3]);
            m_baseLinePointEntry = PointEntity3d.Create(m_points[1]);
            m_sideLinePointEntry = PointEntity3d.Create(m_points[2]);

            // Lines and the three points are optional references; edits to them are what HasImpact
            // and Evaluate respond to.
            AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLine1, refPrimaryLine);
            AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLine2, refSecondaryLine);
            AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceHeight, m_heightPointEntry);
            AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceBasePt, m_baseLinePointEntry);
            AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSidePt, m_sideLinePointEntry);
            // Without a surface, ReferenceDTMSurfaceEntity stays null, and projection and
            // above-surface checks leave heights unchanged.
            if (refDTMSurfaceEntity != null)
            {
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceDTMEnt, refDTMSurfaceEntity);
            }
            
            // ElevationType reads m_elevationType, which is set above, so this must come after it.
            // The profile of the selected line is registered, and with type 2 no profile is
            // registered.
            if (ElevationType == 0 && refPrimaryLine.ActiveProfileEntity != null)
            {
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceProfile, refPrimaryLine.ActiveProfileEntity);
            }
            if (ElevationType == 1 && refSecondaryLine.ActiveProfileEntity != null)
            {
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceProfile, refSecondaryLine.ActiveProfileEntity);
            }

            // The Set* methods later write both these stored entries, through the *Entry
            // properties, and the matching fields, keeping them in step.
            AddEntry((uint)EntryTag.VerticalOffset, verticalOffsetEntry.ShallowCopy());
            AddEntry((uint)EntryTag.TopRadiusPrimary, topRadiusPrimaryEntry.ShallowCopy());
            AddEntry((uint)EntryTag.BaseSlopeRate, baseSlopeEntry.ShallowCopy());
            AddEntry((uint)EntryTag.SideSlopeRate, sideSlopeEntry.ShallowCopy());
            AddEntry((uint)EntryTag.Angle, angleEntry.ShallowCopy());
            AddEntry((uint)EntryTag.AngleInterval, angleIntervalEntry.ShallowCopy());

            // The name is the next one not yet taken in the geometric model's surface entity name
            // set. It uses the caller's prefix, or the default prefix when that is null or empty.
            if (!string.IsNullOrEmpty(namePrefix))
                m_meshName = m_mdModel.GeometricModel.SurfaceEntityNameSet.GetNextAvailableName(namePrefix, string.Empty);
            else
                m_meshName = m_mdModel.GeometricModel.SurfaceEntityNameSet.GetNextAvailableName(CSlopeEntity.MeshNamePrefix, string.Empty);
          
            // The new entity points back to this rule through its RuleHolder, and the rule keeps
            // it through the holder behind CSlopeEntity.
            ConicSlopeEntity cSlopeEnt = mdModel.ConicSlopeEntityNameSet.Add(m_meshName, featureFactory, geomSpace);
            cSlopeEnt.RuleHolder.ObjectReference = this;
            CSlopeEntity = cSlopeEnt;

            // Registered as the mandatory owned target under TargetCslopeEntity.
            AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetCslopeEntity, CSlopeEntity);

            if (CSlopeEntity != null)
            {
                // The entity's prefix becomes the full generated name, and its description is
                // copied into Description.
                CSlopeEntity.MeshNamePrefix = m_meshName;                
                this.Description = CSlopeEntity.m_description;
            }

            // The first mesh is built in the model's ThreeDSpace: a frustum gets a top cap and
            // side faces, a cone a triangle fan from the apex.
            if (isFrustum)
            {
                CreateFrustumMeshSurfaceEntity(m_mdModel.GeometricModel.ThreeDSpace, objectSpace, false, m_meshName, featureFactory);
            }
            else
            {
                CreateMeshSurfaceEntity(m_mdModel.GeometricModel.ThreeDSpace, objectSpace, false, m_meshName, featureFactory);
            }
        }

        /// <summary>
        /// Gets and sets the VerticalOffset attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double VerticalOffset
        {
            get
            {
                return m_verticalOffset;
            }
            set
            {
                m_verticalOffset = value;
            }
        }

        /// <summary>
        /// Gets and sets the TopRadiusPrimary attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double TopRadiusPrimary
        {
            get
            {
                return m_topRadiusPrimary;
            }
            // Writes the field only; SetFrustumHeight is the path that also updates the entry and
            // recomputes.
            set
            {
                m_topRadiusPrimary = value;
            }

        }

        /// <summary>
        /// Gets and sets the ConicHeight attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double ConicHeight
        {
            get
            {
                return m_cslopeHeight;
            }
            // Writes the field only, unlike BaseSlopeRate and SideSlopeRate, which also resize an
            // axis.
            set
            {
                m_cslopeHeight = value;
            }
        }

        /// <summary>
        /// Gets and sets the FrustumHeight attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double FrustumHeight
        {
            get
            {
                return m_frustumHeight;
            }
            set
            {
                m_frustumHeight = value;
            }

        }

        /// <summary>
        /// Gets and sets the AxisLong attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double AxisLong
        {
            // Only the outer axis, index 0, is exposed; the frustum axis is not.
            get
            {
                return m_axisLong[0];
            }
            set
            {
                m_axisLong[0] = value;
            }

        }

        /// <summary>
        /// Gets and sets the AxisShort attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double AxisShort
        {
            get
            {
                return m_axisShort[0];
            }
            set
            {
                m_axisShort[0] = value;
            }

        }

        /// <summary>
        /// Gets and sets the BaseSlopeRate attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double BaseSlopeRate
        {
            get
            {
                return m_baseSlopeRate;
            }
            // Keeps the outer long axis in step with the current height; a zero rate leaves the
            // axis as it was instead of dividing by zero.
            set
            {
                m_baseSlopeRate = value;
                if (m_baseSlopeRate != 0)
                {
                    // Height 6 and rate 2 give a long axis of 3.
                    m_axisLong[0] = m_cslopeHeight / m_baseSlopeRate;
                }
            }

        }

        /// <summary>
        /// Gets and sets the SideSlopeRate attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double SideSlopeRate
        {
            get
            {
                return m_sideSlopeRate;
            }
            // Keeps the outer short axis in step with the current height; a zero rate leaves the
            // axis unchanged.
            set
            {
                m_sideSlopeRate = value;
                if (m_sideSlopeRate != 0)
                {
                    // Height 6 and side rate 3 give a short axis of 2.
                    m_axisShort[0] = m_cslopeHeight / m_sideSlopeRate;
                }
            }

        }

        /// <summary>
        /// Gets and sets the Angle attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double Angle
        {
            get
            {
                return m_angleDisp;
            }
            // Only the degree value changes here; m_angle is re-derived from it at the next
            // recompute, so 45 becomes PI/4 there.
            set
            {
                m_angleDisp = value;
            }

        }

        /// <summary>
        /// Gets and sets the AngleInterval attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double AngleInterval
        {
            get
            {
                return m_angleIntervalDisp;
            }
            // Degree value only; m_angleInterval follows at the next recompute.
            set
            {
                m_angleIntervalDisp = value;
            }

        }

        /// <summary>
        /// Gets and sets the ElevationType attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="int"/>
        /// </value>
        public int ElevationType
        {
            get
            {
                return m_elevationType;
            }
            // 0, 1 or 2 as read by CalcaluteCSlopeOriginPoint; any other value leaves the origin
            // at the intersection's own height.
            set
            {
                m_elevationType = value;
            }
        }

        /// <summary>
        /// Gets and sets the Elevation attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double FixedElevation
        {
            get
            {
                return m_elevation;
            }
            // Used as the origin height only with ElevationType 2.
            set
            {
                m_elevation = value;
            }

        }

        /// <summary>
        /// Gets the AngleEntry attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="AngleEntry"/>
        /// </value>
        public AngleEntry AngleEntry
        {
            // The as cast yields null when the stored entry is not an AngleEntry; the other *Entry
            // properties behave the same way.
            get 
            { 
            return GetEntry((uint)EntryTag.Angle) as AngleEntry;
            }
        }

        /// <summary>
        /// Gets the AngleIntervalEntry attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="AngleEntry"/>
        /// </value>
        public AngleEntry AngleIntervalEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.AngleInterval) as AngleEntry;
            }
        }

        /// <summary>
        /// Gets the BaseSlopeEntry attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="SlopeEntry"/>
        /// </value>
        public SlopeEntry BaseSlopeEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.BaseSlopeRate) as SlopeEntry;
            }
        }


        /// <summary>
        /// Gets the SideSlopeEntry attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="SlopeEntry"/>
        /// </value>
        public SlopeEntry SideSlopeEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.SideSlopeRate) as SlopeEntry;
            }
        }

        /// <summary>
        /// Gets the VerticalOffsetEntry attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="SignedDistanceEntry"/>
        /// </value>
        public SignedDistanceEntry VerticalOffsetEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.VerticalOffset) as SignedDistanceEntry;
            }
        }

        /// <summary>
        /// Gets the TopRadiusPrimaryEntry attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="DistanceEntry"/>
        /// </value>
        public DistanceEntry TopRadiusPrimaryEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.TopRadiusPrimary) as DistanceEntry;
            }
        }

        /// <summary>
        /// Gets and sets the IsClockWise attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="bool"/>
        /// </value>
        public bool IsClockWise
        {
            get
            {
                return m_isClockWise;
            }
            set
            {
                m_isClockWise = value;
            }
        }

        /// <summary>
        /// Gets and sets the IsReverseDir attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="bool"/>
        /// </value>
        public bool IsReverseDir
        {
            get
            {
                return m_isReverseDir;
            }
            set
            {
                m_isReverseDir = value;
            }
        }

        /// <summary>
        /// Gets and sets the IsReverseDir2 attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="bool"/>
        /// </value>
        public bool IsReverseDir2
        {
            get
            {
                return m_isReverseDir2;
            }
            set
            {
                m_isReverseDir2 = value;
            }
        }

        /// <summary>
        /// Gets and sets the IsFrustum attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="bool"/>
        /// </value>
        public bool IsFrustum
        {
            get
            {
                return m_isFrustum;
            }
            set
            {
                m_isFrustum = value;
            }
        }

        /// <summary>
        /// Gets and sets the IsBooleanDTM attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="bool"/>
        /// </value>
        public bool IsBooleanDTM
        {
            get
            {
                return m_boolWithDTM;
            }
            set
            {
                m_boolWithDTM = value;
            }
        }

        /// <summary>
        /// Gets and sets the mOrigOffset attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double OriginOffset
        {
            get
            {
                return m_origOffset[0];
            }
            // Only the first-line station. UpdateCSlopeHeight and UpdateContrlData overwrite it
            // from the intersection unless the intersection distance is 0.
            set
            {
                m_origOffset[0] = value;
            }
        }

        /// <summary>
        /// Gets and sets the mStartOffset attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="double"/>
        /// </value>
        public double StartOffset
        {
            get
            {
                return m_startOffset;
            }
            set
            {
                m_startOffset = value;
            }
        }

        /// <summary>
        /// Gets and sets the m_meshName attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="string"/>
        /// The name associated with this CSlopeEntity.
        /// </value>
        public string ConicSlopeName
        {
            get
            {
                return m_meshName;
            }
            // Changing the name does not rename the existing entity. Evaluate passes it as the
            // mesh name, which is used only when a mesh is first created.
            set
            {
                m_meshName = value;
            }
        }

        /// <summary>
        /// Gets and sets the m_description attribute of the ConicSlopeRule class.
        /// </summary>
        /// <value>
        /// Type: <see cref="string"/>
        /// </value>
        public string Description
        {
            get
            {
                return m_description;
            }
            set
            {
                m_description = value;
            }
        }

        /// <summary>
        /// update control data
        /// </summary>
        public void SetCSlopeHeight(double verticalOffset)
        {
            // Despite the name, the argument is the vertical offset; the apex height is then
            // rebuilt from it by UpdateCSlopeHeight.
            if (verticalOffset != VerticalOffset)
            {
                double oldHeight = VerticalOffset;
                VerticalOffset = verticalOffset;
                // Keeps the current frustum state. On failure, such as no valid origin or a
                // non-positive apex height, the old offset is restored in both the field and the
                // entry.
                bool ret = UpdateCSlopeHeight(IsFrustum);
                if (!ret)
                {
                    VerticalOffset = oldHeight;
                    VerticalOffsetEntry.Value = oldHeight;
                }
            }
        }

		/// <summary>
		/// SetFrustumHeight
		/// </summary>
		/// <param name="topRadiusPrimary"></param>
		public void SetFrustumHeight(double topRadiusPrimary)
        {
            // The argument is the top radius. Field and entry change before the recompute and are
            // not restored if it fails.
            if (topRadiusPrimary != TopRadiusPrimary)
            {
                TopRadiusPrimary = topRadiusPrimary;
                TopRadiusPrimaryEntry.Value = topRadiusPrimary;
                // Zero makes a full cone; any other radius makes a frustum. With radius 1.0, base
                // rate 1.5 and side rate 3, the inner axes become 1.0 and 0.5.
                if (topRadiusPrimary == 0)
                {
                    bool ret = UpdateCSlopeHeight(false);                    
                }
                else
                {
                    bool ret = UpdateCSlopeHeight(true);
                }
            }
        }

        /// <summary>
        /// update control data
        /// </summary>
        /// <param name="isFrustum"></param>
        public void SetFrustum(bool isFrustum)
        {           
            // The result is not used; UpdateFrustumState reports true whatever the recompute does.
            bool ret = UpdateFrustumState(isFrustum);
        }

        /// <summary>
        /// SetBaseSlopeRate
        /// </summary>
        /// <param name="slopeRate"></param>
        public void SetBaseSlopeRate(double slopeRate)
        {
            // An unchanged rate does nothing.
            if (slopeRate != BaseSlopeRate)
            {
                double oldRate = BaseSlopeRate;
                // The new start point is computed first. Only when the rate is positive is it
                // committed to the property, whose setter also resizes the long axis, and to the
                // entry.
                bool ret = UpdateBaselineSlopeRate(BaseSlopeRate, slopeRate);
                if (ret)
                {
                    BaseSlopeRate = slopeRate;
                    BaseSlopeEntry.Value = slopeRate;
                }
                else
                {
                    // A zero or negative rate resets the entry to the previous rate.
                    BaseSlopeEntry.Value = oldRate;
                }
            }
        }

        /// <summary>
        /// SetSideSlopeRate
        /// </summary>
        /// <param name="slopeRate"></param>
        public void SetSideSlopeRate(double slopeRate)
        {
            // An unchanged rate does nothing.
            if (slopeRate != SideSlopeRate)
            {
                double oldRate = SideSlopeRate;
                // The side end is recomputed first; only a positive rate is committed to the
                // property, which also resizes the short axis, and to the entry.
                bool ret = UpdateSidelineSlopeRate(SideSlopeRate, slopeRate);
                if (ret)
                {
                    SideSlopeRate = slopeRate;
                    SideSlopeEntry.Value = slopeRate;
                }
                else
                {
                    // A zero or negative rate resets the entry to the previous rate.
                    SideSlopeEntry.Value = oldRate;
                }
            }
        }

        /// <summary>
        /// SetCSlopeAngle
        /// </summary>
        /// <param name="angle"></param>
        public void SetCSlopeAngle(double angle)
        {
            // Angle takes the new degree value before UpdateCSlopeAngle checks it; values of 0, or
            // of 180 and above, do not move the side point.
            if (angle != this.Angle)
            {
                this.Angle = angle;
                bool ret = UpdateCSlopeAngle(angle);
            }
        }

        /// <summary>
        /// IsPointAboveSurface
        /// </summary>
        double IsPointAboveSurface(DPoint3d point, SurfaceEntity surfEntity)
        {
            // Signed height of the point above the terrain, positive above and negative below. It
            // returns 0 without a surface or element, or for drape codes other than triangle and
            // point-or-side.
            if (surfEntity != null)
            {
                if (surfEntity.SurfaceElement != null)
                {
                    DrapedPoint drpoint = surfEntity.SurfaceElement.DrapePoint(point);
                    if (drpoint != null)
                    {
                        // A point at Z 102 over ground at 100.5 returns 1.5.
                        if (drpoint.Code == DTMDrapedPointCode.PointOrSide 
                         || drpoint.Code == DTMDrapedPointCode.Triangle)
                            return (point.Z - drpoint.Coordinates.Z);
                    }
                }
            }
            return 0;
        }
        /// <summary>
        /// ProjectPointToSurface
        /// </summary>
        void ProjectPointToSurface(ref DPoint3d point, SurfaceEntity surfEntity)
        {
            // Replaces only Z with the terrain height under the point. With no surface or another
            // drape code the point keeps its profile height.
            if (surfEntity != null)
            {
                if (surfEntity.SurfaceElement != null)
                {
                    DrapedPoint drpoint = surfEntity.SurfaceElement.DrapePoint(point);
                    if (drpoint != null)
                    {
                        if (drpoint.Code == DTMDrapedPointCode.PointOrSide 
                         || drpoint.Code == DTMDrapedPointCode.Triangle)
                            point.Z = drpoint.Coordinates.Z;

                    }
                }
            }
        }

        /// <summary>
        /// CreatePointEntity3d
        /// </summary>
        public PointEntity3d CreatePointEntity3d(ThreeDSpace threeDSpace, DPoint3d pointElement)
        {
            // The point is created through the space's featurized factory using a default feature
            // factory.
            DefaultFeatureFactory factory = new DefaultFeatureFactory();

            IPointEntity3dFactory pointFactory = threeDSpace.GetFeaturizedPointEntity3dFactory(factory);
            PointEntity3d feature = pointFactory.CreatePointEntity3d(pointElement);
            return feature;
        }

        /// <summary>
        /// Sets the active profile and geometry class.
        /// </summary>
        static void SetActiveProfileEntity(IObjectTracker objectTracker, LinearEntity2dInPlan entity,
           ProfileEntity profile, ILinearEntity3dFactory factory)
        {          
            // Derived entities are not created when the linear element rule is cleared. The new
            // profile is set only if clearing succeeds; otherwise the entity keeps its previous
            // active profile.
            bool createDerivedEntities = false;  

            if (entity.ClearLinElemByLinEnt3dRuleRule(objectTracker, createDerivedEntities))
            {
                entity.SetActiveProfileEntityByFactory(profile, factory); 
            }
        }

		/// <summary>
		/// CreateLinearEntity2d
		/// </summary>
		/// <returns>A LinearEntity2d.</returns>
		private LinearEntity2dInPlan CreateLinearEntity2d(ILinearEntity2dFactory factory,
            IObjectTracker objectSpace, DPoint3d firstPts, DPoint3d secondPts,
            IObjectHolder linearHolder, string name, double offset)
        {               
            // Builds a two-point construction line and gives it a straight profile from the first
            // line's profile height at the origin station to its height at the given offset.
            LineString linearElement = new LineString(new DPoint3d[] { firstPts, secondPts });

            LinearEntity2d refLinear = factory.CreateLinearEntity2d(linearElement);
            refLinear.GeometryClass = GeometryClass.InternalConstruction;

            // Without a first reference line the method returns null.
            if (ReferenceLine1 != null)
            {
                double oriHeight = 0.0;
                double lastHeight = 0.0;
                if (ReferenceLine1.ActiveProfileEntity != null)
                {
                    // Both heights come from the first line's profile; without one, both ends are
                    // at 0.
                    oriHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0]);
                    lastHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(offset);
                }
                double length = refLinear.Geometry.Length;
                ProfileElement profileElement =
                      new ProfileLine(new DPoint3d(0, oriHeight), new DPoint3d(length, lastHeight));

                // Only an in-plan entity can carry a long section and profile; any other result
                // returns null.
                LinearEntity2dInPlan refLinear2dInPlan = refLinear as LinearEntity2dInPlan;

                if (refLinear2dInPlan != null)
                {
                    // The long section space is created first so its profile factory can be
                    // requested below.
                    LongSectionSpace.CreateInstance(objectSpace, refLinear2dInPlan);
                    refLinear2dInPlan.GeometryClass = GeometryClass.InternalConstruction;

                    ProfileEntity profileEntity = refLinear2dInPlan.LongSectionSpace.
                          GetFeaturizedProfileEntityFactory(name, new DefaultFeatureFactory()).
                          CreateProfileEntity(profileElement);
                    SetActiveProfileEntity(objectSpace, refLinear2dInPlan, profileEntity,null);

                    if (refLinear2dInPlan.ActiveLinearEntity3d != null)
                        refLinear2dInPlan.ActiveLinearEntity3d.GeometryClass = GeometryClass.InternalConstruction;

                    // The holder, when given, receives the new line, and the change is persisted
                    // when a tracker is given.
                    if (linearHolder != null)
                    {
                        linearHolder.ObjectReference = refLinear;
                    }
                    if (objectSpace != null)
                    {
                        objectSpace.PersistChanges(refLinear);
                    }

                    return refLinear2dInPlan;
                }
            }
            return null;
        }

        /// <summary>
        /// GetCSlopeDataPoints
        /// </summary>
        public bool GetCSlopeDataPoints(ref DPoint3d origPoint, ref DPoint3d[] starPoint, ref DPoint3d[] endsPoint, ref DPoint3d[] topPoint)
        {
            // Reports the key points without writing m_points, though it re-derives m_angle,
            // m_angleInterval and the axes. It uses the stored height and does not recompute the
            // origin. The four ref arrays need at least two items.
            if (CSlopeEntity == null)
                return false;
           
            m_angle = Angle * Math.PI / 180;
            
            m_angleInterval = AngleInterval * Math.PI / 180;

            // A negative apex height is rejected, but zero passes; only the angle must be strictly
            // positive.
            if (m_angle <= 0 || m_cslopeHeight < 0)
                return false;

            // These divisions assume non-zero base and side rates.
            m_axisLong[0] = m_cslopeHeight / m_baseSlopeRate;

            m_axisShort[0] = m_cslopeHeight / m_sideSlopeRate;

            // The inner axes change only for a frustum; otherwise index 1 keeps its previous
            // value.
            if (m_isFrustum)
            {
                m_axisLong[1] = (m_cslopeHeight - m_frustumHeight) / m_baseSlopeRate;
                m_axisShort[1] = (m_cslopeHeight - m_frustumHeight) / m_sideSlopeRate;
            }

            //long distance
            double longDist = m_isReverseDir ? (m_origOffset[0] - m_axisLong[0]) : (m_origOffset[0] + m_axisLong[0]);
            // With longDist above, these are the rim start and frustum top start stations: origin
            // station 50 with axis 4 gives 54 forward, or 46 when reversed.
            double longDist2 = m_isReverseDir ? (m_origOffset[0] - m_axisLong[1]) : (m_origOffset[0] + m_axisLong[1]);            

            // get line points
            LinearPoint originPoint = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(m_origOffset[0], 0);
            // Points on the first line at offset 0. The start and frustum points use
            // PointOnExtension, so stations past either end still give a point on the extended
            // line.
            LinearPoint starPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist, 0);
            LinearPoint endPoint = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist2, 0);

            //profile info
            double oriHeight = 0.0;
            double lastHeight = 0.0;
            double lastHeight2 = 0.0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                oriHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0]);
                lastHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist);
                lastHeight2 = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist2);
            }

            //top radius
            double oriOffset = m_topRadiusPrimary * m_baseSlopeRate;
            // Rise from the origin to the apex, e.g. offset 2, radius 1 and rate 1.5 give 3.5.
            double oriStar = m_verticalOffset + oriOffset;

            //get orginal point
            DPoint3d orgPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, oriHeight);
            // Only the ground origin and rim start follow the terrain; the apex and lifted origin
            // keep profile-based heights.
            ProjectPointToSurface(ref orgPoint, ReferenceDTMSurfaceEntity);
            //get start point
            DPoint3d starPts = new DPoint3d(starPoint1.PointOnExtension.X, starPoint1.PointOnExtension.Y, lastHeight);
            ProjectPointToSurface(ref starPts, ReferenceDTMSurfaceEntity);

            //get top point            
            DPoint3d topPoint1 = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, oriHeight + oriStar);

            //get original z position          
            DPoint3d origPoint1 = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, oriHeight + m_verticalOffset);

            //get ending origin point            
            DPoint3d endsPoint1 = new DPoint3d(endPoint.PointOnExtension.X, endPoint.PointOnExtension.Y, Math.Min(origPoint1.Z, lastHeight2 + m_verticalOffset));
         
            // Past 90 degrees the cosine is negative, so the horizontal part is used as a
            // magnitude and the station moves the other way along the line.
            bool isBigAngle = false;
            if (m_angle > Math.PI / 2)
            {
                isBigAngle = true;
            }

            //1st: calculate point by angle
            double horiDist = m_axisShort[0] * Math.Abs(Math.Cos(m_angle));
            // Example: short axis 4 at 120 degrees gives 2 back along the line and about 3.46
            // across it.
            double verDist = m_axisShort[0] * Math.Sin(m_angle);

            double startOffset = horiDist;
            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            // The lateral sign follows m_isClockWise.
            LinearPoint endPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d endPts = new DPoint3d(endPoint1.PointOnExtension.X, endPoint1.PointOnExtension.Y, 0);
            double designHeight = 0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                // The profile is read at origin plus horiDist whatever the direction flags; the
                // terrain height replaces it where a surface covers the point.
                designHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0] + horiDist);
            }
            endPts.Z = designHeight;

            ProjectPointToSurface(ref endPts, ReferenceDTMSurfaceEntity);

            //2nd: calculate point by angle
            // get axis length
            horiDist = m_axisShort[1] * Math.Abs(Math.Cos(m_angle));
            // The same construction with the inner short axis gives the frustum top's side end.
            verDist = m_axisShort[1] * Math.Sin(m_angle);

            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint startPoint2 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d startPts2 = new DPoint3d(startPoint2.PointOnExtension.X, startPoint2.PointOnExtension.Y, origPoint1.Z);
            // Beyond the line, the point is rebuilt perpendicular to the end tangent from the
            // extended point, keeping the lifted origin height.
            if (startPoint2.IsOnExtension)
            {
                startPts2 = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, startPoint2.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);
                startPts2.Z = origPoint1.Z;
            }

            // Output order: starPoint holds the rim start and frustum top start, endsPoint the
            // outer and inner side ends, topPoint the apex and the lifted origin.
            origPoint = orgPoint;
            //start, end, top, topPoint
            //first points
            starPoint[0] = starPts;            
            endsPoint[0] = endPts;
            //second points
            starPoint[1] = endsPoint1;
            endsPoint[1] = startPts2;
            //points
            topPoint[0] = topPoint1;
            topPoint[1] = origPoint1;

            return true;
        }

        /// <summary>
        /// CalcaluteCSlopeOriginPoint
        /// </summary>
        private bool CalcaluteCSlopeOriginPoint(ref double originProfile)
        {           
            // The origin is the first intersection of the two lines' plan geometries. It fails
            // when either line is missing, the lines do not cross, or the crossing lies on an
            // extension of either line.
            if (ReferenceLine1 != null && ReferenceLine2 != null)
            {    
                LinearElement line1 = ReferenceLine1.PlanGeometry;
                LinearElement line2 = ReferenceLine2.PlanGeometry;

                LinearIntersectionCollection col = line1.Intersect(line2);
                if (col == null || col.Count == 0)
                {
                    return false;
                }

                // Only the first intersection is used, even when the lines cross more than once.
                LinearPoint point = col.Item(0).PointOn1;
                // originpoint
                if (point.IsOnExtension)
                {
                    return false;
                }
                LinearPoint ptOn2 = col.Item(0).PointOn2;
                if (ptOn2.IsOnExtension)
                {
                    return false;
                }

                DPoint3d pts = new DPoint3d(point.Coordinates);

               // A distance of 0 keeps the previously stored station, so an origin at the very
               // start of a line uses the older value.
               if (point.DistanceAlong > 0)                                        
                   m_origOffset[0] = point.DistanceAlong;                                           

               if (ptOn2.DistanceAlong > 0)        
                   m_origOffset[1] = ptOn2.DistanceAlong;                                           

                // Types 0 and 1 take the matching line's profile and clear FixedElevation; type 2
                // takes FixedElevation. Otherwise, or without that profile, Z stays at the
                // intersection's height and originProfile keeps the caller's value.
                if (ElevationType == 0 && ReferenceLine1.ActiveProfileEntity != null)
                {
                    originProfile = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0]);
                    pts.Z = originProfile;
                    FixedElevation = 0;
                }
                else if (ElevationType == 1 && ReferenceLine2.ActiveProfileEntity != null)
                {
                    originProfile = ReferenceLine2.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[1]);
                    pts.Z = originProfile;
                    FixedElevation = 0;
                }
                else if (ElevationType == 2)
                {
                    originProfile = FixedElevation;
                    pts.Z = originProfile;
                }

                //origin points
                m_points[0] = pts;
                return true;
            }

            return false;
        }

        /// <summary>
        /// CalcaluteCSlopeAngle
        /// </summary>
        private void CalcaluteCSlopeAngle(DPoint3d origPts, DPoint3d starPts, DPoint3d endPts)
        {
            // Plan-only angle at the origin between the directions to the rim start and to the
            // side point.
            if (ReferenceLine1 != null && ReferenceLine2 != null)
            {
                DVector2d vec0 = new DVector2d(starPts.X - origPts.X, starPts.Y - origPts.Y);
                vec0.NormalizeInPlace();
                DVector2d vec1 = new DVector2d(endPts.X - origPts.X, endPts.Y - origPts.Y);
                vec1.NormalizeInPlace();
                
                // result is in range -1 to 1.
                double cos = vec0.DotProduct(vec1);
                //and now back to radian measure
                m_angle = Math.Acos(cos);

                // Acos yields 0 to PI; for example, directions (1,0) and (1,1) give cos 0.7071 and
                // PI/4, that is 45 degrees.
                if (m_angle < 0)
                    m_angle = -m_angle;
                // Collinear directions, 0 or PI, are replaced with a right angle, so opposite
                // directions give 90 degrees.
                if (m_angle >= Math.PI || m_angle <= 0)
                    m_angle = Math.PI / 2;

                // The entry and the degree field are both updated, so the next re-derivation from
                // Angle keeps this value.
                this.AngleEntry.Value = m_angle;

                m_angleDisp = m_angle * 180.0 / Math.PI;
            }
        }

		/// <summary>
		/// UpdateContrlData the CSlopeEntity, after a input data change or the source data changed.
		/// </summary>
		/// <returns>Was successful?</returns>
		private bool UpdateContrlData(bool isUpdateRefLine = false, bool isUpdateProfile = false, bool isUpdateAngle = false)
        {
            // convert angle to radian(0~PI)
            m_angle = Angle * Math.PI / 180;
            // convert angle interval to radian(0~PI)
            m_angleInterval = AngleInterval * Math.PI / 180;

            // Fails without an entity, with a non-positive angle or interval, or with a negative
            // height.
            if (CSlopeEntity == null || m_angle <= 0 || m_angleInterval <= 0 || m_cslopeHeight < 0)
                return false;

            double origHeight = 0.0;
            // Refreshes the origin stations and m_points[0] from the current line intersection.
            if (!CalcaluteCSlopeOriginPoint(ref origHeight))
            {
                return false;
            }
            //top radius
            double oriOffset = m_topRadiusPrimary * m_baseSlopeRate;
            double oriStar = m_verticalOffset + oriOffset;
            // The apex height is rebuilt only when it is not yet positive or a profile changed;
            // for example, offset 2, rise 1.5 and 0.5 above terrain give 4.
            if (m_cslopeHeight <= 0 || isUpdateProfile == true)
            {
                double eleari = IsPointAboveSurface(m_points[0], ReferenceDTMSurfaceEntity);
                m_cslopeHeight = oriStar + eleari;                
            }
            // if apex height < 0, check the reason.
            if (m_cslopeHeight <= 0)
            {
                // A non-positive apex height stops the update and reports an error through
                // NotificationManager as a dialog.
                NotificationManager.OutputMessage(NotificationManager.OutputMessagePriority.Error,
                         StringLocalizer.Instance.GetLocalizedString("CreateConicSlopeFailed"),
                         StringLocalizer.Instance.GetLocalizedString("ConicSlopeZeroHeight"),
                         NotificationManager.OutputMessageAlert.Dialog);
                return false;
            }
            //frustum height
            if (oriOffset > 0)
            {
                // With height 4 and a 1.5 rise from the top radius this is 2.5. The inner axes
                // then use 4 minus 2.5, so the inner long axis equals the top radius.
                m_frustumHeight = m_cslopeHeight - oriOffset;
            }
            else
            {
                m_frustumHeight = 0;
            }

            m_axisLong[0] = m_cslopeHeight / m_baseSlopeRate;

            m_axisShort[0] = m_cslopeHeight / m_sideSlopeRate;

            if (m_isFrustum)
            {                
                // When the inner height is not positive, the frustum falls back to a full cone and
                // m_isFrustum is cleared.
                if ((m_cslopeHeight - m_frustumHeight) > 0)
                {
                    m_axisLong[1] = (m_cslopeHeight - m_frustumHeight) / m_baseSlopeRate;
                    m_axisShort[1] = (m_cslopeHeight - m_frustumHeight) / m_sideSlopeRate;
                }
                else
                {
                    m_isFrustum = false;
                    m_frustumHeight = 0;
                }                
            }
           
            //long distance
            double longDist = m_isReverseDir ? (m_origOffset[0] - m_axisLong[0]) : (m_origOffset[0] + m_axisLong[0]);
            double longDist2 = m_isReverseDir ? (m_origOffset[0] - m_axisLong[1]) : (m_origOffset[0] + m_axisLong[1]);
            // The start station is stored only when positive.
            if (longDist > 0)
            {
                m_startOffset = longDist;
            }
            // get line points
            LinearPoint originPoint = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(m_origOffset[0], 0);
            LinearPoint starPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist, 0);
            LinearPoint endPoint = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist2, 0);

            //profile info
            double oriHeight = 0.0;
            double lastHeight = 0.0;
            double lastHeight2 = 0.0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {                
                oriHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0]);
                lastHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist);
                lastHeight2 = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist2);
            }

            //get orginal point
            DPoint3d orgPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, oriHeight);
            ProjectPointToSurface(ref orgPoint,ReferenceDTMSurfaceEntity);
            //get start point
            DPoint3d starPts = new DPoint3d(starPoint1.PointOnExtension.X, starPoint1.PointOnExtension.Y, lastHeight);
            ProjectPointToSurface(ref starPts, ReferenceDTMSurfaceEntity);

            //get top point            
            DPoint3d topPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, origHeight + oriStar);
            //get original z position          
            DPoint3d origPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, origHeight + m_verticalOffset);
            //get ending origin point            
            DPoint3d endsPoint = new DPoint3d(endPoint.PointOnExtension.X, endPoint.PointOnExtension.Y,Math.Min(origPoint.Z,lastHeight2+ m_verticalOffset));

            // After a line or profile change, the angle is re-measured against a point on the
            // second line one short axis from its origin station. This happens before the side
            // points below use the angle.
            if (isUpdateRefLine == true)
            {
                // Forward or backward along the second line according to m_isReverseDir2.
                double endOffset = m_isReverseDir2 ? (m_origOffset[1] - m_axisShort[0]) : (m_origOffset[1] + m_axisShort[0]);

                LinearPoint endPointOnLine2 = ReferenceLine2.BaseGeometry.GetPointAtDistanceOffset(endOffset, 0);

                DPoint3d endPts1 = new DPoint3d(endPointOnLine2.PointOnExtension.X, endPointOnLine2.PointOnExtension.Y, 0);

                CalcaluteCSlopeAngle(orgPoint, starPts, endPts1);
            }

            // Same side point construction as in GetCSlopeDataPoints, now using the possibly
            // re-measured angle.
            bool isBigAngle = false;
            if (m_angle > Math.PI / 2)
            {
                isBigAngle = true;
            }

            //1st: calculate point by angle
            double horiDist = m_axisShort[0] * Math.Abs(Math.Cos(m_angle));
            double verDist = m_axisShort[0] * Math.Sin(m_angle);

            double startOffset = horiDist;
            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint endPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);
                                
            DPoint3d endPts = new DPoint3d(endPoint1.PointOnExtension.X, endPoint1.PointOnExtension.Y, 0);
            // Here the outer side end is also rebuilt from the end tangent when its station falls
            // beyond the line.
            if (endPoint1.IsOnExtension)
            {
                endPts = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, endPoint1.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);

            }

            double designHeight = 0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                designHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0] + horiDist);
            }
            endPts.Z = designHeight;

            ProjectPointToSurface(ref endPts,ReferenceDTMSurfaceEntity);            

            //2nd: calculate point by angle
            // get axis length
            horiDist = m_axisShort[1] * Math.Abs(Math.Cos(m_angle));
            verDist = m_axisShort[1] * Math.Sin(m_angle);

            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint startPoint2 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d startPts2 = new DPoint3d(startPoint2.PointOnExtension.X, startPoint2.PointOnExtension.Y, origPoint.Z);
            if (startPoint2.IsOnExtension)
            {
                startPts2 = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, startPoint2.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);
                startPts2.Z = origPoint.Z;
            }

            // Results go to the shared arrays with the index meaning given at m_points; m_endPoint
            // mirrors indexes 2 and 5.
            m_points[0] = orgPoint;
            //start, end, top, topPoint
            //first points
            m_points[1] = starPts;
            m_points[2] = endPts;
            m_endPoint[0] = endPts;
            //second points
            m_points[3] = topPoint;
            m_points[4] = endsPoint;
            m_points[5] = startPts2;
            m_endPoint[1] = startPts2;
            //points
            m_points[6] = origPoint;
            return true;
        }

        /// <summary>
        /// update baseline slope rate
        /// </summary>
        /// <returns>Was successful?</returns>
        public bool UpdateBaselineSlopeRate(double oldVal, double dataVal)
        {
            // Only positive rates are accepted; a rejected rate changes nothing.
            if (dataVal <= 0)
                return false;

            if (CSlopeEntity != null)
            {
                // get current value
                m_verticalOffset = VerticalOffset;
                m_cslopeHeight = ConicHeight;
                m_frustumHeight = FrustumHeight;
                m_isReverseDir = IsReverseDir;
                m_origOffset[0] = OriginOffset;
            }          

            // ratio update
            double ratio0 = m_cslopeHeight / oldVal;
            // Only the long axis, start station and start point change; apex height and side point
            // stay as they were.
            m_baseSlopeRate = dataVal;

            // X update
            m_axisLong[0] = m_cslopeHeight / m_baseSlopeRate;

            // start offset update
            double longDist = m_isReverseDir ? (m_origOffset[0] - m_axisLong[0]) : (m_origOffset[0] + m_axisLong[0]);
            // The start station is stored only when positive.
            if (longDist > 0)
            {
                m_startOffset = longDist;
            }

            LinearPoint starPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist, 0);
            double startHeight = 0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                startHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist);
            }
            DPoint3d starPts = new DPoint3d(starPoint1.PointOnExtension.X, starPoint1.PointOnExtension.Y, startHeight);
            ProjectPointToSurface(ref starPts,ReferenceDTMSurfaceEntity);
            // When a modification of this point reaches Evaluate, it recomputes control data and
            // rebuilds the mesh.
            if (RefStartPoint != null)
            {
                RefStartPoint.Coordinates = starPts;
            }
            return true;
        }

        /// <summary>
        /// UpdateSidelineSlopeRate the CSlopeEntity, after a input data change or the source data changed.
        /// </summary>
        /// <returns>Was successful?</returns>
        public bool UpdateSidelineSlopeRate(double oldVal, double dataVal)
        {
            // Only positive rates are accepted; a rejected rate changes nothing.
            if (dataVal <= 0)
                return false;

            if (CSlopeEntity != null)
            {
                // get current value
                m_angle = Angle * Math.PI / 180;
                m_verticalOffset = VerticalOffset;
                m_cslopeHeight = ConicHeight;
                m_frustumHeight = FrustumHeight;
                m_isClockWise = IsClockWise;
                m_isReverseDir = IsReverseDir;
                m_origOffset[0] = OriginOffset;
            }

            // axis value             
            double ratio0 = m_cslopeHeight / oldVal;
            // Only the short axis and the outer side end are recomputed.
            m_sideSlopeRate = dataVal;

            // Y update
            m_axisShort[0] = m_cslopeHeight / m_sideSlopeRate;

            bool isBigAngle = false;
            if (m_angle > Math.PI / 2)
            {
                isBigAngle = true;
            }

            double horiDist = m_axisShort[0] * Math.Abs(Math.Cos(m_angle));
            double verDist = m_axisShort[0] * Math.Sin(m_angle);

            double startOffset = horiDist;
            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint endPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d endPts = new DPoint3d(endPoint1.PointOnExtension.X, endPoint1.PointOnExtension.Y, 0);
            if (endPoint1.IsOnExtension)
            {
                endPts = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, endPoint1.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);
                
            }

            double designHeight = 0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                // The profile is read at origin plus horiDist; the terrain height replaces it
                // where covered.
                designHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0] + horiDist);
            }
            endPts.Z = designHeight;

            ProjectPointToSurface(ref endPts,ReferenceDTMSurfaceEntity);

            // Moving the side point entity makes a later Evaluate recompute control data and
            // rebuild the mesh.
            if (RefEndPoint != null)
            {
                RefEndPoint.Coordinates = endPts;
            }
            return true;
        }

        /// <summary>
        /// UpdateCSlopeAngle the CSlopeEntity, after a input data change or the source data changed.
        /// </summary>
        /// <returns>Was successful?</returns>
        public bool UpdateCSlopeAngle(double dataVal)
        {           
            // The argument is in degrees; 0, or 180 and above, leave everything unchanged and
            // return the current flag.
            if (dataVal >= 180 || dataVal == 0)
                return m_AngleChanged;

            // Fields are refreshed only with an entity, and m_angle comes from the argument rather
            // than from Angle.
            if (CSlopeEntity != null)
            {
                // get current value
                m_angle = dataVal * Math.PI / 180;
                m_verticalOffset = VerticalOffset;
                m_cslopeHeight = ConicHeight;
                m_frustumHeight = FrustumHeight;
                m_isClockWise = IsClockWise;                
                m_baseSlopeRate = BaseSlopeRate;
                m_sideSlopeRate = SideSlopeRate;
                m_isReverseDir = IsReverseDir;
                m_origOffset[0] = OriginOffset;
            }

            // axis value
            m_axisShort[0] = m_cslopeHeight / m_sideSlopeRate;

            bool isBigAngle = false;
            if (m_angle > Math.PI / 2)
            {
                isBigAngle = true;
            }

            double horiDist = m_axisShort[0] * Math.Abs(Math.Cos(m_angle));
            double verDist = m_axisShort[0] * Math.Sin(m_angle);

            double startOffset = horiDist;
            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint endPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d endPts = new DPoint3d(endPoint1.PointOnExtension.X, endPoint1.PointOnExtension.Y, 0);
            if (endPoint1.IsOnExtension)
            {
                endPts = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, endPoint1.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);
                
            }

            double designHeight = 0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                // Here the profile is read at startOffset, the station actually used for the side
                // point.
                designHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(startOffset);
            }
            endPts.Z = designHeight;

            ProjectPointToSurface(ref endPts,ReferenceDTMSurfaceEntity);

            if (RefEndPoint != null)
            {                
                RefEndPoint.Coordinates = endPts;
            }
            // Every accepted angle returns true.
            m_AngleChanged = true;
            return m_AngleChanged;
        }

        /// <summary>
        /// UpdateFrustumState the CSlopeEntity, after a input data change or the source data changed.
        /// </summary>
        /// <returns>Was successful?</returns>
        public bool UpdateFrustumState(bool isFrustum)   
        {
            // The recompute result is not used; true is returned in every case.
            bool ret = UpdateCSlopeHeight(isFrustum);
            return true;
        }
        /// <summary>
        /// UpdateCSlopeHeight the CSlopeEntity, after a input data change or the source data changed.
        /// </summary>
        /// <returns>Was successful?</returns>
        public bool UpdateCSlopeHeight(bool isFrustum)
        {
            // Full recompute that always rebuilds the apex height from offset, top radius rise and
            // the origin's height above terrain, then refreshes m_points and the height point
            // entity.
            if (CSlopeEntity == null)
                return false;

            // A negative radius is rejected; zero is allowed.
            if (m_topRadiusPrimary < 0)
                return false;
                     
            // The requested frustum state is stored before validation and may be cleared again
            // below.
            m_isFrustum = isFrustum;

            // convert angle to radian(0~PI)
            m_angle = Angle * Math.PI / 180;
            // convert angle interval to radian(0~PI)
            m_angleInterval = AngleInterval * Math.PI / 180;

            if (m_angle <= 0)
                return false;

           
            double origHeight = 0.0;
            if (!CalcaluteCSlopeOriginPoint(ref origHeight))
            {
                return false;
            }

            //top radius
            double oriOffset = m_topRadiusPrimary * m_baseSlopeRate;
            double oriStar = m_verticalOffset + oriOffset;

            // Example: origin 0.5 above terrain, offset 2 and a 1.5 rise give apex height 4.
            double eleari = IsPointAboveSurface(m_points[0], ReferenceDTMSurfaceEntity);
            m_cslopeHeight = oriStar + eleari;
            // if apex height < 0, check the reason.
            if (m_cslopeHeight <= 0)
            {
                NotificationManager.OutputMessage(NotificationManager.OutputMessagePriority.Error,
                         StringLocalizer.Instance.GetLocalizedString("CreateConicSlopeFailed"),
                         StringLocalizer.Instance.GetLocalizedString("ConicSlopeZeroHeight"),
                         NotificationManager.OutputMessageAlert.Dialog);
                return false;
            }
            //frustum height
            if (oriOffset > 0)
            {
                m_frustumHeight = m_cslopeHeight - oriOffset;
            }
            else
            {
                m_frustumHeight = 0;
            }

            m_axisLong[0] = m_cslopeHeight / m_baseSlopeRate;

            m_axisShort[0] = m_cslopeHeight / m_sideSlopeRate;

            if (m_isFrustum)
            {
                if ((m_cslopeHeight - m_frustumHeight) > 0)
                {
                    m_axisLong[1] = (m_cslopeHeight - m_frustumHeight) / m_baseSlopeRate;
                    m_axisShort[1] = (m_cslopeHeight - m_frustumHeight) / m_sideSlopeRate;
                }
                else
                {
                    m_isFrustum = false;
                    m_frustumHeight = 0;
                }
            }            

            //long distance
            double longDist = m_isReverseDir ? (m_origOffset[0] - m_axisLong[0]) : (m_origOffset[0] + m_axisLong[0]);
            double longDist2 = m_isReverseDir ? (m_origOffset[0] - m_axisLong[1]) : (m_origOffset[0] + m_axisLong[1]);
            if (longDist > 0)
            {
                m_startOffset = longDist;
            }
            // get line points
            LinearPoint originPoint = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(m_origOffset[0], 0);
            LinearPoint starPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist, 0);
            LinearPoint endPoint1 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(longDist2, 0);

            //profile info
            double oriHeight = 0.0;
            double lastHeight = 0.0;
            double lastHeight2 = 0.0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {                
                oriHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0]);
                lastHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist);
                lastHeight2 = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(longDist2);
            }

            //get orginal point
            DPoint3d orgPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, oriHeight);
            ProjectPointToSurface(ref orgPoint, ReferenceDTMSurfaceEntity);
            //get start point
            DPoint3d starPts = new DPoint3d(starPoint1.PointOnExtension.X, starPoint1.PointOnExtension.Y, lastHeight);
            ProjectPointToSurface(ref starPts, ReferenceDTMSurfaceEntity);

            //get top point            
            DPoint3d topPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, origHeight + oriStar);

            //get original z position          
            DPoint3d origPoint = new DPoint3d(originPoint.Coordinates.X, originPoint.Coordinates.Y, origHeight + m_verticalOffset);

            //get ending origin point            
            DPoint3d endsPoint = new DPoint3d(endPoint1.PointOnExtension.X, endPoint1.PointOnExtension.Y, Math.Min(origPoint.Z, lastHeight2 + m_verticalOffset));

            bool isBigAngle = false;
            if (m_angle > Math.PI / 2)
            {
                isBigAngle = true;
            }

            //1st: calculate point by angle
            double horiDist = m_axisShort[0] * Math.Abs(Math.Cos(m_angle));
            double verDist = m_axisShort[0] * Math.Sin(m_angle);

            double startOffset = horiDist;
            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint endPoint2 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d endPts = new DPoint3d(endPoint2.PointOnExtension.X, endPoint2.PointOnExtension.Y, 0);
            if (endPoint2.IsOnExtension)
            {
                endPts = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, endPoint2.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);
                
            }

            double designHeight = 0;
            if (ReferenceLine1.ActiveProfileEntity != null)
            {
                designHeight = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(m_origOffset[0] + horiDist);
            }
            endPts.Z = designHeight;

            ProjectPointToSurface(ref endPts, ReferenceDTMSurfaceEntity);

            //2nd: calculate point by angle
            // get axis length
            horiDist = m_axisShort[1] * Math.Abs(Math.Cos(m_angle));
            verDist = m_axisShort[1] * Math.Sin(m_angle);

            if (!isBigAngle)
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] - horiDist) : (m_origOffset[0] + horiDist);
            }
            else
            {
                startOffset = m_isReverseDir ? (m_origOffset[0] + horiDist) : (m_origOffset[0] - horiDist);
            }
            LinearPoint startPoint3 = ReferenceLine1.BaseGeometry.GetPointAtDistanceOffset(startOffset, m_isClockWise ? verDist : -verDist);

            DPoint3d startPts2 = new DPoint3d(startPoint3.PointOnExtension.X, startPoint3.PointOnExtension.Y, origPoint.Z);
            if (startPoint3.IsOnExtension)
            {
                startPts2 = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry, startPoint3.PointOnExtension, startOffset, m_isClockWise ? -verDist : verDist);
                startPts2.Z = origPoint.Z;
            }

            m_points[0] = orgPoint;
            //start, end, top, topPoint
            //first points
            m_points[1] = starPts;
            m_points[2] = endPts;
            m_endPoint[0] = endPts;
            //second points
            m_points[3] = topPoint;
            m_points[4] = endsPoint;
            m_points[5] = startPts2;
            m_endPoint[1] = startPts2;
            //points
            m_points[6] = origPoint;

            // The height point goes to the apex for a cone, or to the lifted origin for a frustum.
            if (RefHeightPoint != null)
            {
                // world state does not change,then manually change height.
                if (m_isFrustum == false)  
                {
                    // Evaluate treats any edit of this point as a reason to rebuild the mesh from
                    // m_points without reading its coordinates, so a one-unit raise is enough.
                    if (RefHeightPoint.Coordinates != m_points[3])
                    {
                        RefHeightPoint.Coordinates = m_points[3];
                    }
                    else
                    {
                        RefHeightPoint.Coordinates = new DPoint3d(m_points[3].X, m_points[3].Y, (m_points[3].Z + 1));
                    }
                }
                else
                {
                    if (RefHeightPoint.Coordinates != m_points[6])
                    {
                        RefHeightPoint.Coordinates = m_points[6];
                    }
                    else
                    {
                        RefHeightPoint.Coordinates = new DPoint3d(m_points[6].X, m_points[6].Y, (m_points[6].Z + 1));
                    }
                }
            }           
            return true;
        }

        /// <summary>
        /// update conic slope parameters to entity
        /// </summary>
        private void UpdateCslopeParams(bool isUpdateEntity)
        {
            // Writes m_angle and m_angleInterval back as degrees, so Angle and AngleInterval match
            // what the mesh uses.
            if (CSlopeEntity != null)
            {
                // angle reset
                Angle = m_angle * 180.0 / Math.PI;
                AngleInterval = m_angleInterval * 180.0 / Math.PI;                                
            }
        }

        /// <summary>
        /// Creates or updates the boolean rule of the CSlopeEntity with the DTM
        /// </summary>
        private void DoBooleanOpWithDTM(SurfaceEntity refSurfaceEntity, IObjectTracker objectSpace)
        {
            // Does nothing without an entity or when DTM operations are off.
            if (CSlopeEntity == null || m_boolWithDTM == false)
                return;

            BooleanCSlopeEntityByDTMRule boolRule = null;
            // The first rule of this type that refers to the entity is reused and given the entity
            // again; otherwise a new one is created against the given surface.
            foreach (var rule in CSlopeEntity.GetRuleReferences<BooleanCSlopeEntityByDTMRule>())
            {
                boolRule = rule;
                break;
            }

            if (boolRule == null)
            {
                // The model's ThreeDSpace is used first; without it, the entity's own space is
                // used if it is a ThreeDSpace, else null.
                boolRule = new BooleanCSlopeEntityByDTMRule(m_civilModel,
                    m_mdModel.GeometricModel?.ThreeDSpace ?? CSlopeEntity.GeometricSpace as ThreeDSpace, refSurfaceEntity, CSlopeEntity, objectSpace);
            }
            else
            {
                boolRule.UpdataConicSlope(CSlopeEntity);
            }
            // The rule is persisted only when a tracker is given.
            if (boolRule != null && objectSpace != null)
            {
                objectSpace.PersistChanges(boolRule);
            }
        }

        /// <summary>
        /// Creates or updates the cut-fill mesh rule of the CSlopeEntity with the DTM
        /// </summary>
        private void DoCutFillMeshWithDTM(SurfaceEntity refSurfaceEntity, IObjectTracker objectSpace)
        {
            // Does nothing without an entity or when DTM operations are off.
            if (CSlopeEntity == null || m_boolWithDTM == false)
                return;

            GetCSlopeDTMCutFillMeshRule cfMeshRule = null;
            foreach (var rule in CSlopeEntity.GetRuleReferences<GetCSlopeDTMCutFillMeshRule>())
            {
                cfMeshRule = rule;
                break;
            }

            if (cfMeshRule == null)
            {
                // A new cut-fill rule also receives the conic slope name; an existing one is
                // updated with the entity and tracker.
                cfMeshRule = new GetCSlopeDTMCutFillMeshRule(m_civilModel,
                    m_mdModel.GeometricModel?.ThreeDSpace ?? CSlopeEntity.GeometricSpace as ThreeDSpace, refSurfaceEntity, CSlopeEntity, objectSpace, this.ConicSlopeName, null);
            }
            else
            {
                cfMeshRule.UpdataConicSlope(CSlopeEntity,objectSpace);
            }
            if (cfMeshRule != null && objectSpace != null)
            {
                objectSpace.PersistChanges(cfMeshRule);
            }
        }
        /// <summary>
        /// Calculate the offset point extension
        /// </summary>
        private DPoint3d GetPointatOffsetfromExtension(LinearElement element, DPoint3d lp, double station, double dist)
        {
            // A negative station lies before the start, so the start tangent is used; otherwise
            // the end tangent. The direction is that tangent turned by +PI/2, and callers pass the
            // lateral offset with the sign opposite to their GetPointAtDistanceOffset call.
            if (station < 0)
            {
                return Helper.GetPointAtDistanceAndDirection(lp, element.StartPoint.TangentDirection + (0.5 * Math.PI), dist);
            }
            else
            {
                return Helper.GetPointAtDistanceAndDirection(lp, element.EndPoint.TangentDirection + (0.5 * Math.PI), dist);
            }

        }

        /// <summary>
        /// Samples the outer rim from startPts to endtPts. Intermediate points lie on an
        /// ellipse-like curve whose long axis runs along the first line and whose short axis lies
        /// at the full swept angle.
        /// </summary>
        public List<DPoint3d> GetCurvePoints(DPoint3d startPts, DPoint3d endtPts)
        {
            double angleInter = 0;
            // An interval of zero or less is replaced with 10°.
            if (m_angleInterval <= 0)
            {
                m_angleInterval = 10.0 * Math.PI / 180.0;
            }
            angleInter = m_angleInterval;

            // if angle less than angle interval
            if (angleInter >= m_angle)
            {
                // A sweep not larger than the step is divided into ten, e.g. 30 degrees with a
                // 45-degree step uses 3-degree steps.
                angleInter = m_angle / 10.0;
            }           

            double outAngle = m_angle;        

            // Clearing first keeps repeated calls from accumulating points.
            m_pointList.Clear();
            m_pointList.Add(startPts);

            bool isBigAngle = false;          
            // Intermediate rays only: curAngle never reaches m_angle, and the end point is
            // appended after the loop. For example, a 90° sweep with a 10° step yields 10°..80°,
            // so 8 points plus start and end make 10 vertices. A step of zero would never advance,
            // so an m_angleInterval of zero or less is replaced with 10° above.
            for (double curAngle = angleInter; curAngle < m_angle; curAngle += angleInter)
            {
                if (ReferenceLine1 != null)
                {
                    double designAngle = curAngle;
                   

                    // Rim radius at curAngle: the long axis at 0 and the short axis at the full
                    // sweep. For a 90-degree sweep with axes 10 and 5, 45 degrees gives 50 /
                    // sqrt(62.5), about 6.32, the ellipse radius there.
                    double longX = m_axisShort[0] * m_axisLong[0] * Math.Sin(outAngle) /
                                    Math.Sqrt(m_axisLong[0] * m_axisLong[0] * Math.Sin(designAngle) * Math.Sin(designAngle) +
                                              m_axisShort[0] * m_axisShort[0] * Math.Sin(outAngle - designAngle) * Math.Sin(outAngle - designAngle));


                    // Once past 90 degrees the flag stays set for the rest of the sweep, and
                    // stations move back along the line.
                    if (curAngle > Math.PI / 2)
                    {
                        isBigAngle = true;
                    }

                    // Splits the radius into an across-line part and an along-line magnitude.
                    double offsetY = longX * Math.Sin(curAngle);
                    double offsetX = longX * Math.Abs(Math.Cos(curAngle));       

                    double height = 0;
                    double horiDist = 0;
                    LinearPoint endPoint4;
                    DPoint3d endPts=new DPoint3d();
                    // With m_isClockWise the lateral offset is used as a positive magnitude;
                    // otherwise it is negated.
                    if (!isBigAngle)
                    {
                        horiDist = m_isReverseDir ? (m_origOffset[0] - Math.Abs(offsetX)) : (m_origOffset[0] + Math.Abs(offsetX));
                        endPoint4 = ReferenceLine1.PlanGeometry.GetPointAtDistanceOffset(horiDist,
                                        m_isClockWise ? Math.Abs(offsetY) : -offsetY);                        
                    }
                    else
                    {
                        horiDist = m_isReverseDir ? (m_origOffset[0] + Math.Abs(offsetX)) : (m_origOffset[0] - Math.Abs(offsetX));
                        endPoint4 = ReferenceLine1.PlanGeometry.GetPointAtDistanceOffset(horiDist,
                                        m_isClockWise ? Math.Abs(offsetY) : -offsetY);                        
                    }

                    // Height comes from the profile at the station chosen by m_isReverseDir alone,
                    // without the past-90-degree switch, then is replaced by terrain height where
                    // covered.
                    if (ReferenceLine1.ActiveProfileEntity != null)
                    {
                        height = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(
                            m_isReverseDir ? (m_origOffset[0] - Math.Abs(offsetX)) : (m_origOffset[0] + Math.Abs(offsetX)));
                    }
                    endPts.Set(endPoint4.Coordinates.X, endPoint4.Coordinates.Y, height);
                    // if is a extension point
                    if (endPoint4.IsOnExtension)
                    {
                        // Beyond the line, the point is rebuilt from the end tangent and keeps the
                        // profile height before projection.
                        endPts = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry,
                                endPoint4.PointOnExtension, horiDist, m_isClockWise ? -offsetY : Math.Abs(offsetY));
                        endPts.Z = height;
                    }                    
                    ProjectPointToSurface(ref endPts,ReferenceDTMSurfaceEntity);

                    // add conic points
                    m_pointList.Add(endPts);
                }
            }

            // The given end closes the rim, so the list always starts with startPts and ends with
            // endtPts.
            m_pointList.Add(endtPts);

            return m_pointList;
        }

        /// <summary>
        /// Samples the frustum top rim with the inner axes and the same step as GetCurvePoints, so
        /// both lists have equal length.
        /// </summary>
        public List<DPoint3d> GetFrustumCurvePoints(DPoint3d startPts, DPoint3d endtPts)
        {
            double angleInter;
            if (m_angleInterval <= 0)
            {
                m_angleInterval = 10.0 * Math.PI / 180.0;
            }
            angleInter = m_angleInterval;

            // if angle less than angle interval
            if (angleInter >= m_angle)
            {
                angleInter = m_angle / 10.0;
            }            

            double outAngle = m_angle;            

            m_frustumList.Clear();
            m_frustumList.Add(startPts);

            bool isBigAngle = false;
            for (double curAngle = angleInter; curAngle < m_angle; curAngle += angleInter)
            {
                if (ReferenceLine1 != null)
                {
                    double designAngle = curAngle;
                                      
                    // Same radius formula as the outer rim, with the inner axes in place of the
                    // outer ones.
                    double longX = m_axisShort[1] * m_axisLong[1] * Math.Sin(outAngle) /
                                    Math.Sqrt(m_axisLong[1] * m_axisLong[1] * Math.Sin(designAngle) * Math.Sin(designAngle) +
                                              m_axisShort[1] * m_axisShort[1] * Math.Sin(outAngle - designAngle) * Math.Sin(outAngle - designAngle));

                    double offsetY = longX * Math.Sin(curAngle);
                    double offsetX = Math.Abs(longX * Math.Cos(curAngle));
                    
                    if (curAngle > Math.PI / 2)
                    {
                        isBigAngle = true;
                    }
                    
                    double height = 0;
                    double horiDist = 0;
                    LinearPoint endPoint4;
                    DPoint3d endPts=new DPoint3d();
                    if (!isBigAngle)
                    {
                        horiDist = m_isReverseDir ? (m_origOffset[0] - Math.Abs(offsetX)) : (m_origOffset[0] + Math.Abs(offsetX));
                        endPoint4 = ReferenceLine1.PlanGeometry.GetPointAtDistanceOffset(horiDist,
                                        m_isClockWise ? Math.Abs(offsetY) : -offsetY);                        
                    }
                    else
                    {
                        horiDist = m_isReverseDir ? (m_origOffset[0] + Math.Abs(offsetX)) : (m_origOffset[0] - Math.Abs(offsetX));
                        endPoint4 = ReferenceLine1.PlanGeometry.GetPointAtDistanceOffset(horiDist,
                                        m_isClockWise ? Math.Abs(offsetY) : -offsetY);                        
                    }

                    if (ReferenceLine1.ActiveProfileEntity != null)
                    {
                        height = ReferenceLine1.ActiveProfileEntity.ProfileGeometry.GetYAtX(
                            m_isReverseDir ? (m_origOffset[0] - Math.Abs(offsetX)) : (m_origOffset[0] + Math.Abs(offsetX)));
                    }
                    // Height is the lower of the lifted origin height and profile height plus
                    // offset, e.g. min(105, 103 + 1) gives 104. These points are not projected to
                    // the terrain.
                    endPts.Set(endPoint4.Coordinates.X, endPoint4.Coordinates.Y, Math.Min(m_points[6].Z, height+m_verticalOffset));
                    // if is a extension point
                    if (endPoint4.IsOnExtension)
                    {
                        endPts = GetPointatOffsetfromExtension(ReferenceLine1.PlanGeometry,
                                endPoint4.PointOnExtension, horiDist, m_isClockWise ? -offsetY : Math.Abs(offsetY));
                        endPts.Z = Math.Min(m_points[6].Z, height+ m_verticalOffset);
                    }

                    // add conic points
                    m_frustumList.Add(endPts);
                }
            }
            // The given end closes the frustum top rim.
            m_frustumList.Add(endtPts);

            return m_frustumList;
        }
        /// <summary>
        /// CreateMeshSurfaceEntity
        /// </summary>
        private bool CreateMeshSurfaceEntity(GeometricSpace geomSpace, IObjectTracker objectSpace,
            bool isUpdate, string meshName, IFeatureFactory featureFactory)
        {
            // Returns false without an entity.
            if (CSlopeEntity != null)
            {
                // update cslope params
                UpdateCslopeParams(true);
                // get start and end point
                GetCurvePoints(m_points[1], m_points[2]);
                // get mesh surface from
                PolyfaceHeader meshMesh = PolyfaceHeader.New();
                List<DPoint3d> meshElment = new List<DPoint3d>();

                // Each rim point after the first forms a triangle with the previous point and the
                // apex m_points[3]. A point equal to the previous one is skipped, so 10 rim points
                // give 9 triangles.
                DPoint3d referPoint = m_points[1];
                foreach (var pts in m_pointList)
                {
                    if (pts == referPoint) 
                        continue;                    

                    meshElment.Add(referPoint);
                    meshElment.Add(m_points[3]);
                    meshElment.Add(pts);

                    meshMesh.AddPolygon(meshElment); //set points
                    referPoint = pts;
                    // Cleared so the next triangle starts empty.
                    meshElment.Clear();
                }

                MeshElement meshElement = new MeshElement(meshMesh);

                //create featurized mesh surface entity

                if (featureFactory == null)
                    featureFactory = new DefaultFeatureFactory();

                //create or update entity                
                MeshSurfaceEntity meshSurEntity = null;
                // The first build creates a named mesh entity in the given space, which must be a
                // ThreeDSpace or an exception is thrown. Later builds only replace the existing
                // mesh geometry.
                if (CSlopeEntity.MeshSurfEntity == null)
                {
                    ThreeDSpace threeDGeomSpace = geomSpace as ThreeDSpace;
                    if (!(geomSpace is ThreeDSpace))
                    {
                        throw new Exception("Was not able to create geometric model");
                    }                  
                    meshSurEntity = threeDGeomSpace.GetNamedFeaturizedMeshSurfaceEntityFactory(meshName, featureFactory).CreateMeshSurfaceEntity(meshElement);
                    if (meshSurEntity != null)
                    {
                        meshSurEntity.AssignGeometry(meshElement);
                    }
                }
                else
                {
                    CSlopeEntity.MeshSurfEntity.AssignGeometry(meshElement);
                }
                // An existing mesh takes precedence over a newly created one, and
                // SetMeshSurfaceEntity's result is returned.
                return CSlopeEntity.SetMeshSurfaceEntity(CSlopeEntity.MeshSurfEntity != null ? CSlopeEntity.MeshSurfEntity : meshSurEntity);
            }

            return false;
        }

        /// <summary>
        /// CreateFrustumMeshSurfaceEntity
        /// </summary>
        private bool CreateFrustumMeshSurfaceEntity(GeometricSpace geomSpace, IObjectTracker objectSpace,
            bool isUpdate, string meshName,IFeatureFactory featureFactory)
        {
            // Returns false without an entity.
            if (CSlopeEntity != null)
            {
                // update cslope params
                UpdateCslopeParams(true);
                // get start and end point
                GetCurvePoints(m_points[1], m_points[2]);
                // get start and end point
                GetFrustumCurvePoints(m_points[4], m_points[5]);
                // get mesh surface from
                PolyfaceHeader meshMesh = PolyfaceHeader.New();
                List<DPoint3d> meshElment = new List<DPoint3d>();

                // Top cap: one polygon from the lifted origin through every frustum rim point,
                // from start to end.
                meshElment.Add(m_points[6]);
                meshElment.AddRange(m_frustumList.ToArray());
                meshMesh.AddPolygon(meshElment); //set points

                List<DPoint3d> sideElment = new List<DPoint3d>();
                // Side faces pair consecutive outer and inner rim points into a quadrilateral in
                // the order outer, inner, next inner, next outer. The loop ends with the shorter
                // list.
                DPoint3d referPoint = m_points[1];
                DPoint3d referPoint2 = m_points[4];
                // add polygon
                
                for (IEnumerator<DPoint3d> enumerator1 = m_pointList.GetEnumerator(), enumerator2 = m_frustumList.GetEnumerator();
                    enumerator1.MoveNext() && enumerator2.MoveNext();)
                {                   
                        // Points equal to the previous ones are skipped, which drops the starting
                        // pair.
                        if (enumerator1.Current == referPoint || enumerator2.Current == referPoint2)
                            continue;
                        sideElment.Add(referPoint);
                        sideElment.Add(referPoint2);
                        sideElment.Add(enumerator2.Current);
                        sideElment.Add(enumerator1.Current);
                        meshMesh.AddPolygon(sideElment); //set points

                        referPoint = enumerator1.Current;
                        referPoint2 = enumerator2.Current;
                        sideElment.Clear();  
                }                              

                MeshElement meshElement = new MeshElement(meshMesh);
                
                if (featureFactory == null)
                    featureFactory = new DefaultFeatureFactory();

                //create or update entity                
                MeshSurfaceEntity meshSurEntity = null;
                // Same create-or-reassign step as for the cone mesh; a non-ThreeDSpace space
                // throws on first creation.
                if (CSlopeEntity.MeshSurfEntity == null)
                {
                    ThreeDSpace threeDGeomSpace = geomSpace as ThreeDSpace;
                    if (!(geomSpace is ThreeDSpace))
                    {
                        throw new Exception("Was not able to create geometric model");
                    }                  

                    meshSurEntity = threeDGeomSpace.GetNamedFeaturizedMeshSurfaceEntityFactory(meshName, featureFactory).CreateMeshSurfaceEntity(meshElement);
                    if (meshSurEntity != null)
                    {
                        meshSurEntity.AssignGeometry(meshElement);
                    }
                }
                else
                {
                    CSlopeEntity.MeshSurfEntity.AssignGeometry(meshElement);
                }
                return CSlopeEntity.SetMeshSurfaceEntity(CSlopeEntity.MeshSurfEntity != null ? CSlopeEntity.MeshSurfEntity : meshSurEntity);
            }

            return false;
        }

        /// <summary>
        /// Swapping the holder changes which entity CSlopeEntity returns.
        /// </summary>
        internal IObjectHolder CSlopeHolder
        {
            get { return m_referenceCSlopeEntityHolder; }
            set { m_referenceCSlopeEntityHolder = value; }
        }

        /// <summary>
        /// Gets and sets the conic slope entity associated with this rule.
        /// </summary>
        /// <value>A Conic Slope Entity.</value>
        public ConicSlopeEntity CSlopeEntity
        {
            // Reads the holder's reference as a ConicSlopeEntity; a reference of another type
            // reads as null.
            get { return m_referenceCSlopeEntityHolder.ObjectReference as ConicSlopeEntity; }
            set { m_referenceCSlopeEntityHolder.ObjectReference = value; }
        }

        /// <summary>
        /// Reference lookups by ReferenceTag key, as registered in the constructor.
        /// </summary>
        public SurfaceEntity ReferenceDTMSurfaceEntity
        {
            get { return GetReferenceEntity<SurfaceEntity>((uint)ReferenceTag.ReferenceDTMEnt); }
        }

        public LinearEntity2dInPlan ReferenceLine1
        {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLine1); }
        }

        public LinearEntity2dInPlan ReferenceLine2
        {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLine2); }
        }
      
        /// <summary>
        /// RefHeightPoint, RefStartPoint and RefEndPoint return the point entities built from
        /// m_points[3], [1] and [2] at construction.
        /// </summary>
        public PointEntity3d RefHeightPoint
        {
            get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTag.ReferenceHeight); }
        }
        public PointEntity3d RefStartPoint
        {
            get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTag.ReferenceBasePt); }
        }
        public PointEntity3d RefEndPoint
        {
            get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTag.ReferenceSidePt); }
        }
        /// <summary>
        /// Checks the references to see if any changed.
        /// </summary>
        /// <param name="changeInfo">The change info.</param>
        /// <returns>True if reference entity of interest was modified.</returns>
        private bool RefEntityWasModified(ObjectChangeInfo changeInfo)
        {
            // Matches on type only, so a modification to any profile, point or in-plan linear
            // entity counts, not just this rule's references.
            if (changeInfo != null)
            {
                if (changeInfo.CLRObject is ProfileEntity || changeInfo.CLRObject is PointEntity3d || changeInfo.CLRObject is LinearEntity2dInPlan)
                {
                    // An entity or instance of interest was modified.
                    if (changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                    {
                        // If IsOnApplicationData == true then this is a modification that
                        // was initiated by the application and not by some rule.  We 
                        // only care about modification which have to do with application
                        // data.
                        if (changeInfo.IsOnApplicationData == true)
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Indicates whether this rule contains an entity or instance involved in the change event.
        /// </summary>
        /// <param name="changeInfo">The change info associated with the change event.</param>
        /// <remarks>
        ///  	<para>
        ///  Rules are not always evaluated after every change event.  For example, when setting the value
        ///  of a real or integer property on an existing instance, the rule engine first asks the affected
        ///  rules if they are affected.  If a rule does not know about the entity or instance, then the engine
        ///  will not evaluate that rule.
        ///</para><para>
        ///  Another important design principle in OM is that a rule should not attempt to evaluate the
        ///  affects of another rule.  The framework takes care of determining causal sequences in change
        ///  events.
        ///  </para>
        /// </remarks>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            // The rule reports impact exactly when RefEntityWasModified finds a relevant
            // modification.
            if (RefEntityWasModified(changeInfo))
            {
                return true;
            }
            object origObj = changeInfo.CLRObject;

            return false;
        }

        /// <summary>
        /// Evaluates this rule (recalculate its value).
        /// </summary>
        /// <param name="info">Contextual information supplied by the rule engine.</param>
        /// <returns>True if successful.</returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // Fails at once without an entity or a first reference line.
            if (CSlopeEntity == null || ReferenceLine1 == null)
                return new RuleEvaluationReport(RuleProcessingStatus.Failed);
            bool boolRet = false;

            // Events are examined in order, and the first one that leads to a successful recompute
            // ends the evaluation.
            foreach (ObjectChangeInfo ob in changeEvents)
            {
                if (ob.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                {
                    if (ob.IsOnApplicationData == true)
                    {
                        object origObj = ob.CLRObject;

                        LinearEntity2dInPlan refEntity1 = origObj as LinearEntity2dInPlan;
                        ProfileEntity refProfile = origObj as ProfileEntity;
                        PointEntity3d refEntity3 = origObj as PointEntity3d;
                        if (refEntity1 != null || refEntity3 != null || refProfile != null)
                        {
                            if (refEntity1 != null || refProfile != null)
                            {
                                // A line or profile change re-measures the angle; a profile change
                                // also rebuilds the apex height.
                                boolRet = UpdateContrlData(true, refProfile != null ? true : false, false);
                            }
                            if (refEntity3 != null)
                            {
                                // A start or side point edit recomputes with defaults, keeping
                                // angle and height unless the height is not positive.
                                if (Object.Equals(refEntity3,RefStartPoint) ||Object.Equals(refEntity3,RefEndPoint))
                                {
                                    boolRet = UpdateContrlData();
                                }
                                // A height point edit needs no recompute; the mesh is rebuilt from
                                // the current m_points.
                                if (Object.Equals(refEntity3,RefHeightPoint))
                                {
                                    boolRet = true;
                                }
                            }
                            if (boolRet)
                            {
                                bool getMesh = true;
                                // The mesh shape follows m_isFrustum, which the recompute may have
                                // cleared.
                                if (!m_isFrustum)
                                {
                                    getMesh = CreateMeshSurfaceEntity(CSlopeEntity.GeometricSpace, objectSpace, true, ConicSlopeName, null); 
                                }
                                else
                                {
                                    getMesh = CreateFrustumMeshSurfaceEntity(CSlopeEntity.GeometricSpace, objectSpace, true, ConicSlopeName, null);
                                }
                                // A failed mesh build fails the whole evaluation.
                                if (!getMesh)
                                {
                                    return new RuleEvaluationReport(RuleProcessingStatus.Failed);
                                }
                                //update with DTM
                                if (m_boolWithDTM && objectSpace != null)
                                {
                                    // The rule itself is persisted with the tracker while DTM
                                    // operations are on.
                                    objectSpace.PersistChanges(this);
                                }

                                return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
                            }
                        }                            
                    }
                }
            }

            // With no relevant event, or when every recompute failed, the evaluation is still
            // accepted.
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        /// <summary>
        /// Checks the integrity.
        /// </summary>
        /// <param name="report">The report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        /// <summary>
        /// Factory over the protected empty constructor; the instance has no entries, references or
        /// conic slope entity registered.
        /// </summary>
        public static ConicSlopeRule Create()
        {
            return new ConicSlopeRule();
        }
    }
}
