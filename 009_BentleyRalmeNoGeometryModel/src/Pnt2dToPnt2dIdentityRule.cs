using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;

using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule that places the target at the position of a reference point, converted into the
    /// target's geometric space.
    /// </summary>
    public class Pnt2dToPnt2dIdentityRule : BasePointEntity2dRule, ISnapMode
    {
        /// <summary>
        /// Tags for mandatory Reference types.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedPoint
        }

        /// <summary>
        /// Tags for the Entry types.
        /// </summary>
        private enum EntryTag
        {
            ReferencedPoint
        }
        private ILogger m_logger;

        #region Constructors
        /// <summary>
        /// This protected constructor is needed for Xml deserialization.
        /// </summary>
        protected Pnt2dToPnt2dIdentityRule() { }

        internal static Pnt2dToPnt2dIdentityRule Create()
        {
            return new Pnt2dToPnt2dIdentityRule();
        }
        /// <summary>
        /// Creates the rule using the supplied PointEntry as a reference point and factory
        /// to do the construction of the target point.
        /// </summary>
        /// <param name="referencePnt"> The PointEntry defining the reference point. Expected to be
        /// owned - reference points entry objects must be owned.</param>
        /// <param name="factory"> A point factory to drive the construction of the target point.
        /// The appropriate 2D or 3D point will be created by the factory.
        /// </param>
        public Pnt2dToPnt2dIdentityRule(PointEntry referencePnt, IPointEntity2dFactory factory)
        {
            // Take the reference on the point - this is not yet set.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePnt.PointElement);

            // Create the point
            CreateGeometry(factory);
        }

        /// <summary>
        /// Creates the IdentityRule with the given target point to be driven.
        /// Normally the target is constructed using the other contsructor.
        /// </summary>
        /// <param name="referencePnt"> Reference point PointEntry. Expected to be owned.</param>
        /// <param name="target"> Target point containing the target geometry to be driven. Expected
        /// to be owned.</param>
        public Pnt2dToPnt2dIdentityRule(PointEntry referencePnt, PointEntity2d target)
            : base(target)
        {
            // Take the reference on the point
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePnt.PointElement);

            // Base(target) sets the target first, so UpdateGeometry has a point to write into.
            UpdateGeometry();
        }
        #endregion

        /// <summary>
        /// The reference pointelement
        /// </summary>
        public PointEntity2d ReferencePoint
        {
            get
            {
                // Counts interests only to tell whether any exist; with none, the entry fallback
                // below is used.
                int entryIdx = 0;
                foreach (Entity entity in GetAllInterests())
                {
                    entryIdx++;
                }

                PointEntity2d pointRef = null;
                if (entryIdx > 0)
                    pointRef = GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPoint);

                // A deserialized rule may hold the point only as an entry, not as a reference.
                if (pointRef == null && null != InternalReferencePointEntry)
                    pointRef = InternalReferencePointEntry.PointElement;

                return pointRef;
            }
        }

        /// <summary>
        /// Get the internally reference PointEntry
        /// </summary>
        PointEntry InternalReferencePointEntry
        {
            get { return (GetEntry((uint)EntryTag.ReferencedPoint) as PointEntry); }
        }

        /// <summary>
        /// Returns the Reference point entry. Note this will return a temporary
        /// value if this is a pure serialization rule. This will have no effect because the
        /// temporary value is actually ignored during deserialization.
        /// </summary>
        public PointEntry ReferencePointEntry
        {
            get
            {
                PointEntry pointEntry = InternalReferencePointEntry;
                if (null == pointEntry)
                    pointEntry = PointEntry.Create(ReferencePoint);

                return pointEntry;
            }
        }

        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                    m_logger = ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());

                return m_logger;
            }
        }

        /// <summary>
        /// Calculate the point location independent of the Domain.  The calculation will
        /// be in the reference point space.  Some subsequent conversion may be requred.
        /// </summary>
        /// <returns></returns>
        protected override DPoint3d ConstructTarget()
        {
            // Stays undefined when there is no reference point, which marks the target Invalid.
            DPoint3d point = Helper.UndefinedPoint;
            if (ReferencePoint != null)
            {
                // Check if kind of coordinate spaces are as expected: UTM vs. Geographic
                if (TargetPointEntity2d != null)
                    point = GeometricSpaceCoordinateConverter.ConvertCoordinates(ReferencePoint.GeometricSpace,
                        ReferencePoint.Coordinates, TargetPointEntity2d.GeometricSpace, TargetPointEntity2d.Coordinates.Y);
                else
                    point = ReferencePoint.Coordinates;
            }

            return point;
        }
        #region ISnapMode Members

        /// <summary>
        /// Property SnapModeAccudraw
        /// </summary>
        SnapPositionType ISnapMode.SnapMode
        {
            get { return SnapPositionType.Origin; }
        }
        /// <summary>
        /// Property Reference1
        /// </summary>
        GeometricEntity ISnapMode.Reference1
        {
            get { return ReferencePoint; }
        }
        /// <summary>
        /// Property Reference2
        /// </summary>
        GeometricEntity ISnapMode.Reference2
        {
            get { return null; }
        }
        #endregion

        /// <summary>
        /// Rule specific instance intergrity checking
        /// </summary>
        /// <param name="report"> Model instance in the scope of Error Checking.
        ///        Implementor can call AddLog to add more logs to the report.</param>        
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // Reported only when neither the reference nor the entry supplies a point.
            if (ReferencePoint == null && null == InternalReferencePointEntry)
                report.AddLog(true, this, " : Missing ReferencePoint.");
        }
    }
}
