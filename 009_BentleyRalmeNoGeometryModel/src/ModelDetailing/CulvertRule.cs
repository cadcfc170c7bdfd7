using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry.GeometricPrimatives;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    /// <summary>
    /// Rule captures a vertical offset from a main corridor along with a 2d culvert plan line and the 3d corridor
    /// with which the culvert must operate.
    /// This rule keeps a reference to the target as a passive degree of freedom.  The target corridor references this rule in a
    /// cascade so that whenever the target corridor changes, the passive degree of freedom can make sure to
    /// keep the target consistent.
    /// </summary>
    public sealed class CulvertRule : RoadwayDesigner.CorridorControlingRule
    {
        #region -  Entry and Reference Tag Enumeratorions   -
        /// <summary>
        /// These values key the persisted entries, so existing numbers must stay unchanged.
        /// </summary>
        private enum EntryTags
        {
            Station = 1,
            SkewAngle = 2,
            VerticalOffset = 3,
            StartDistance = 4,
            EndDistance = 5,
        }
        private enum ReferenceTag
        {
            ReferenceCorridor = 1
        }
        #endregion

        private string m_templateName;   // to allow for custom import/export scalable meshes 
        public string m_culvertName;
        public double m_culvertLen;
        public CivilModel m_civilModel;

        public static CulvertRule Create()
        {
            return new CulvertRule();
        }

        /// <summary>
        /// The target corridor is held outside the rule's reference entries, so it is not a
        /// dependency of the geometry. It is the passive degree of freedom the summary describes.
        /// </summary>
        IObjectHolder m_targetCorridorHolder = new ObjectHolder();

        /// <summary>
        /// Do not use.  Necesary for overwrite
        /// </summary>
        private CulvertRule() { }

        public CulvertRule(CivilModel civilModel)
            : base(civilModel)
        {
        }

        /// <summary>
        /// Construct a culvert rule
        /// </summary>
        /// 
        public CulvertRule(CivilModel civilModel, RoadwayDesigner.Corridor mainCorridor, RoadwayDesigner.Corridor targetCorridor, DistanceAlongEntry station, AngleEntry skewAngle, SignedDistanceEntry verticalOffset, String templateName, ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            m_civilModel = civilModel;

            m_templateName = templateName;

            // Set up the entries.
            AddEntry((uint)EntryTags.Station, station.ShallowCopy());
            AddEntry((uint)EntryTags.SkewAngle, skewAngle.ShallowCopy());
            AddEntry((uint)EntryTags.VerticalOffset, verticalOffset.ShallowCopy());

            // Set up the references.
            if (null != mainCorridor) AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceCorridor, mainCorridor, false);
            // A null target leaves the holder empty, and TargetCorridor then returns null.
            if (null != targetCorridor) m_targetCorridorHolder.ObjectReference = targetCorridor;

            // Geometry is built last because ConstructTarget reads the entries and the reference
            // added above.
            CreateGeometry(factory, true);
        }

        /// <summary>
        /// Gets or sets the scalable mesh template used when exporting/importing.
        /// </summary>
        public String TemplateName
        {
            get { return m_templateName; }
            set { m_templateName = value; }
        }

        /// <summary>
        /// Returns the station at which the culvert's influence resides
        /// </summary>
        public DistanceAlongEntry LocStation
        {
            get { return GetEntry((uint)EntryTags.Station) as DistanceAlongEntry; }
        }

        /// <summary>
        /// Returns the angle between the main corridor normal and the culvert normal.
        /// The angle should default to as close to 90 degrees as possible.  
        /// UI will represent this as Skew.
        /// </summary>
        public AngleEntry SkewAngle
        {
            get { return GetEntry((uint)EntryTags.SkewAngle) as AngleEntry; }
        }
        /// <summary>
        /// Gets the vertical offset of the culvert to the target corridor
        /// </summary>
        public SignedDistanceEntry VerticalOffset
        {
            get { return GetEntry((uint)EntryTags.VerticalOffset) as SignedDistanceEntry; }
        }

        /// <summary>
        /// Gets the the offset representing the beginning of the culvert's influence region along the target corridor. The beginning of this influence region is the rotated culvert line as it cross the target corridor before it intersects the main corridor.
        /// </summary>
        public DistanceAlongEntry StartDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)EntryTags.StartDistance); }
        }

        /// <summary>
        /// Gets the the offset representing the end of the culvert's influence region along the target corridor. The end of this ifluence region is the rotated culvert line as it crosses the target corridor after it intersects the main corridor.
        /// </summary>
        public DistanceAlongEntry EndDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)EntryTags.EndDistance); }
        }

        /// <summary>
        /// Set the target corridor for the given culvert
        /// </summary>
        /// <param name="corridor">The target corridor</param>
        ///
        public void SetTargetCorridor(RoadwayDesigner.Corridor corridor)
        {
            TargetCorridorHolder.ObjectReference = corridor;
        }

        internal IObjectHolder TargetCorridorHolder
        {
            get { return m_targetCorridorHolder; }
            set { m_targetCorridorHolder = value; }
        }
        public RoadwayDesigner.Corridor TargetCorridor
        {
            get { return m_targetCorridorHolder.ObjectReference as RoadwayDesigner.Corridor; }
        }

        /// <summary>
        /// Gets the base line of the main reference corridor.
        /// The base line is consturcted as XY.
        /// </summary>
        public LinearEntity2dInPlan RefCorridorBaseLine
        {
            get
            {
                if (null != ReferenceCorridor)
                {
                    return ReferenceCorridor.BaseRule.BaseHorizontal as LinearEntity2dInPlan;
                }
                return null;
            }
        }
        /// <summary>
        /// Gets the Reference Corridro (Main Corridor) for this culvert rule.
        /// </summary>
        public RoadwayDesigner.Corridor ReferenceCorridor
        {
            get { return GetReferenceEntity<RoadwayDesigner.Corridor>((uint)ReferenceTag.ReferenceCorridor); }
        }

        /// <summary>
        /// Gets/Sets the culvert horizontal line length.
        /// The culvert line is calcualted based on the beta angle and length of the culvert across the 
        /// main corridor. It is used to make the computation of the surface.
        /// </summary>
        /// 
        public double CulvertLength
        {
            get { return m_culvertLen; }
            set { m_culvertLen = value; }
        }
        /// <summary>
        /// Use the skew angle, local station and vertical offset to construct
        /// a culvert horizontal line.
        /// </summary>
        protected override LinearGeometry.LinearElement ConstructTarget()
        {
            // The limits are strict, so a station exactly at the corridor start or end produces no
            // culvert.
            if (null != ReferenceCorridor && (LocStation.Value > ReferenceCorridor.StartDistance && LocStation.Value < ReferenceCorridor.EndDistance))
            {
                // The line construction will be simply prependicular to the point along the main corridor.
                DPoint3d point1; DPoint3d point2;

                // Get the beta angle.
                double beta = SkewAngle.Value;
                // Get the distance to the start of culvert from the reference alignment
                double dist = LocStation.Value;

                BaseCorridorRule baseRule = ReferenceCorridor.BaseRule;
                if (null != baseRule && null != baseRule.TrueBaseHorizontal)
                {
                    // define the length increments to extend or shrink the line.
                    double lenIncrement = 1.0;

                    //If the angle is greter than 90 then set this to true
                    bool greaterThanNinety = false;
                    // Check if the angle is parallel to the reference corridor.  In this case, line needs to be extended along the width of the main corridor.
                    bool forceAlongTheWidth = true;  //Initially.. we will assume we force along teh width
                    double tempBeta = beta;
                    // Maximum half width of the main refrence corridor.
                    double halfWidth = Math.Max(ReferenceCorridor.MaximumRightOffset, ReferenceCorridor.MaximumLeftOffset);
                    // Tollerance of extension from culvert line .
                    double tol = 0.1 * halfWidth;
                    // At exactly 90 degrees, or when the tangent is zero, the line stays across
                    // the width with no along-station shift. Otherwise each end shifts along the
                    // alignment by halfWidth / |tan(beta)|. For a halfWidth of 10 and a beta of 45
                    // degrees, the shift is 10.
                    if (tempBeta != Math.PI / 2 && Math.Tan(tempBeta) != 0)
                    {
                        //The angle shoould not forced along the width
                        forceAlongTheWidth = false;
                        lenIncrement = halfWidth / Math.Abs(Math.Tan(tempBeta));
                    }
                    if (tempBeta > Math.PI / 2)
                    {
                        greaterThanNinety = true;
                    }
                    // A zero half width would make the offsets collapse onto the alignment, so no
                    // line is built.
                    if (!(halfWidth).Equals(0.0))
                    {
                        // Two length of the line both smaller the main corridor maximum right or left representing the beginning and end of the influence region.
                        double commandStart = 0.9 * (ReferenceCorridor.MaximumRightOffset) + tol;
                        double commandEnd = 0.9 * (ReferenceCorridor.MaximumLeftOffset) - tol;

                        LinearPoint referenceOrigo = RefCorridorBaseLine.BaseGeometry.GetPointAtDistanceOffset(dist, 0.0);
                        // The point 100 further along gives the alignment's local direction.
                        // Normalising it leaves a unit tangent that the increment scales.
                        LinearPoint Origo2 = RefCorridorBaseLine.BaseGeometry.GetPointAtDistanceOffset(dist + 100, 0.0);

                        DVector2d displacement = new DVector2d((Origo2.Coordinates.X - referenceOrigo.Coordinates.X),
                          (Origo2.Coordinates.Y - referenceOrigo.Coordinates.Y));

                         displacement.NormalizeInPlace();

                        DVector2d vectorCommand = DVector2d.Multiply(lenIncrement, displacement);

                        LinearPoint pointCulvertStart = RefCorridorBaseLine.BaseGeometry.GetPointAtDistanceOffset(dist, commandStart);
                        LinearPoint pointCulvertEnd = RefCorridorBaseLine.BaseGeometry.GetPointAtDistanceOffset(dist, commandEnd);

                        // extend the line by adding
                        if (forceAlongTheWidth)
                        {
                            point1 = new DPoint3d(pointCulvertEnd.Coordinates.X, pointCulvertEnd.Coordinates.Y, 0.0);
                            point2 = new DPoint3d(pointCulvertStart.Coordinates.X, pointCulvertStart.Coordinates.Y, 0.0);
                        }
                        else
                        {
                            //Extend from the start
                            if (!greaterThanNinety)
                            {
                                point1 = new DPoint3d(pointCulvertEnd.Coordinates.X + vectorCommand.X, pointCulvertEnd.Coordinates.Y + vectorCommand.Y, 0.0);
                            }
                            else
                            {
                                point1 = new DPoint3d(pointCulvertEnd.Coordinates.X - vectorCommand.X, pointCulvertEnd.Coordinates.Y - vectorCommand.Y, 0.0);
                            }
                            //Extend from the end
                            if (!greaterThanNinety)
                            {
                                point2 = new DPoint3d(pointCulvertStart.Coordinates.X - vectorCommand.X, pointCulvertStart.Coordinates.Y - vectorCommand.Y, 0.0);
                            }
                            else
                            {
                                point2 = new DPoint3d(pointCulvertStart.Coordinates.X + vectorCommand.X, pointCulvertStart.Coordinates.Y + vectorCommand.Y, 0.0);
                            }
                        }
                        if (null != ReferenceCorridor.ExteriorBoundary3d)
                        {
                            // Truncate the line to the corridor exterior boundary.
                            Bentley.RalmeNo.LinearGeometry.Line line = Bentley.RalmeNo.LinearGeometry.Line.Create1(point1, point2);
                            LinearIntersectionCollection intersections = ReferenceCorridor.ExteriorBoundary3d.PlanGeometry.Intersect(line);
                            if (null == intersections || intersections.Count < 2) return null;

                            // Check that the intersections are on the geometry.
                            LinearPoint totalEndodePoint = intersections.Item(0).PointOn1;
                            if (totalEndodePoint.IsOnExtension) return null;
                            LinearPoint totalStartPoint = intersections.Item(1).PointOn1;
                            if (totalStartPoint.IsOnExtension) return null;

                            return Bentley.RalmeNo.LinearGeometry.Line.Create1(totalEndodePoint.Coordinates, totalStartPoint.Coordinates);
                        }
                    }
                }
            }
            return null;
        }
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
    }


    /// <summary>
    /// Controller that keeps editable copies of the rule entries. It creates and persists a rule
    /// once references and a factory are available.
    /// </summary>
    public class CulvertRuleController : GeometricRuleController<CulvertRule>
    {
        // Properties in support of the model
        EntryHolder<DistanceAlongEntry> m_locDistanceHolder;   //Distance along the main corridor
        EntryHolder<AngleEntry> m_skewAngleHolder;    //Culvert skew angle
        EntryHolder<SignedDistanceEntry> m_verticalOffsetHolder;  //Vertical offset
        RoadwayDesigner.Corridor m_referenceCorridor;  // Reference Corridor
        RoadwayDesigner.Corridor m_targetCorridor;     // Target Corridor
        ILinearEntity2dFactory m_factory;
        private TwoDSpace m_geometricSpace;
        private String m_templateName;     // template name used for scal;able mesh import and export



        public CulvertRuleController()
        {
            InitializeNullEntries();
        }

        public CulvertRuleController(IObjectTracker objectSpace, CulvertRule rule)
          : base(objectSpace, rule)
        {
            // The finally block makes sure the holders are never null, even if reading from the
            // rule throws.
            try
            {
                m_geometricSpace = rule.TargetTwoDSpace;

                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
        }

        public EntryHolder<DistanceAlongEntry> LocStation
        {
            get { return m_locDistanceHolder;}
        }
        public EntryHolder<AngleEntry> LocDirection
        {
            get { return m_skewAngleHolder; }
        }
        public EntryHolder<SignedDistanceEntry> VerticalOffset
        {
            get { return m_verticalOffsetHolder; }
        }

        /// <summary>
        /// This immediately tries to create the rule, so Install must have supplied the factory
        /// first, or nothing is created.
        /// </summary>
        public void SetReferences(RoadwayDesigner.Corridor refCorridor, RoadwayDesigner.Corridor targetCorridor,String templateName)
        {
            m_referenceCorridor = refCorridor;
            m_targetCorridor = targetCorridor;
            m_templateName = templateName;
            UpdateRule();
        }
        public RoadwayDesigner.Corridor ReferenceCorridor
        {
            get { return m_referenceCorridor; }
        }

        public RoadwayDesigner.Corridor TargetCorridor
        {
            get { return m_targetCorridor; }
        }
        public void Install(IObjectTracker objectSpace, Bentley.RalmeNo.Model.CivilModel civilModel, TwoDSpace twoDSpace, ILinearEntity2dFactory factory)
        {
            m_geometricSpace = twoDSpace;
            m_factory = factory;
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// If this object is in the Rule configuration and the rule is null, then creates one from local data and persists the changes.
        /// </summary>
        public override void UpdateRule()
        {
            // A rule is only created when none exists yet. Later calls do not rebuild an existing
            // rule.
            if (null == CurrentRule
                && null != ReferenceCorridor
                && null != m_factory)
            {
                CulvertRule newRule = new CulvertRule(CivilModel, ReferenceCorridor, TargetCorridor, m_locDistanceHolder.Entry, m_skewAngleHolder.Entry, m_verticalOffsetHolder.Entry,m_templateName, m_factory);
                ObjectSpace.PersistChanges(newRule);
                CurrentRule = newRule;
            }
        }
        private void InitializeNullEntries()
        {
            // These configurations are not yet loaded to choices or are brand new.
            if (null == m_locDistanceHolder)
            {
                m_locDistanceHolder = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));
            }
            if (null == m_skewAngleHolder)
            {
                // The defaults for a new culvert are station 0.0, skew 90.0 and vertical offset
                // 1.0.
                m_skewAngleHolder = new EntryHolder<AngleEntry>(new AngleEntry(90.0));
            }
            if(null == m_verticalOffsetHolder)
            {
                m_verticalOffsetHolder = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(1.0));
            }
        }

        private void NullEntries()
        {
            m_locDistanceHolder = null;
            m_skewAngleHolder = null;
        }

        private void SetEntries()
        {
            // Shallow copies let the controller be edited without changing the rule's entries in
            // place.
            if (null != CurrentRule.LocStation)
            {
                m_locDistanceHolder = new EntryHolder<DistanceAlongEntry>(CurrentRule.LocStation.ShallowCopy() as DistanceAlongEntry);
            }
            if (null != CurrentRule.SkewAngle)
            {
                m_skewAngleHolder = new EntryHolder<AngleEntry>(CurrentRule.SkewAngle.ShallowCopy() as AngleEntry);
            }
            if (null != CurrentRule.VerticalOffset)
            {
                m_verticalOffsetHolder = new EntryHolder<SignedDistanceEntry>(CurrentRule.VerticalOffset.ShallowCopy() as SignedDistanceEntry);
            }
        }
        //This is the place where passive deegres of freedom are set.
        //These are informativly expressed in the controler., the have no effect on geometry, however.
        private void SetPassiveEntries()
        {

        }
        /// <summary>
        /// Holders missing after the refresh fall back to the defaults.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }
        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }
    }
}
