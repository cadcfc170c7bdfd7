/*
 * Computes surface-water flow lines over a reference terrain model (DTM) and the water film depth
 * along each one, and stores them as flow line entities in a flow model component. The component
 * is then given a derived terrain model built from those lines. The full constructor registers the
 * inputs and runs ConstructTarget. ConstructGeometry gathers ridge start points, from the DTM's
 * ridge lines plus user points, and traces a downhill grade line from each.
 * ConstructFlowLineEntities turns the grade lines into depth profiles and reconciles them with
 * existing entities. Evaluate either appends lines for newly related points or regenerates all
 * lines. The cached fields m_ridgePoints and m_flowLines act as "compute when null" state between
 * these calls.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Concurrent;

using Bentley.RalmeNo.GeometryModel.ContentManagement;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;

using Bentley.EC.Persistence;

using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel
{
    public class FlowModelFromDTMAnalysisRule : EnhancedRule
    {
        /// <summary>
        /// Chord tolerance used to stroke curved linear entities into line strings in the private
        /// AddUserPoint overload.
        /// </summary>
        private const double CHORDTOLERANCE = .1;
        /// <summary>
        /// Tag values are the uint keys under which the base rule stores the reference, entries and
        /// target, so they must stay stable.
        /// </summary>
        private enum ReferenceTags { DTMEntity = 10 }
        private enum EntryTags
        {
            RainfallIntensity = 10,
            TextureDepth = 20,
            Formula = 30,
            FlowlineInterval = 40,
            UseEASlope = 50
        };
        private enum TargetTags { TargetFlowModelComponent = 10 }

        /// <summary>
        /// Grade-line start points. Null means not yet gathered; ConstructGeometry fills it once
        /// and later calls reuse it.
        /// </summary>
        private List<DPoint3d> m_ridgePoints;
        /// <summary>
        /// One array per traced grade line, each starting at one ridge point. Setting this to null
        /// makes the next ConstructGeometry recompute every line.
        /// </summary>
        private List<DPoint3d[]> m_flowLines;
        /// <summary>
        /// When this holder has an object, TargetFlowModelComponent returns it in preference to the
        /// registered target entity.
        /// </summary>
        private IObjectHolder m_targetComponentHolder = new ObjectHolder();
        private IObjectHolder m_targetDeltaDTMEntityHolder = new ObjectHolder();
        /// <summary>
        /// Each element is cast to PointEntity in ConstructGeometry. Elements are appended to the
        /// ridge points only when those are first generated.
        /// </summary>
        private IList m_userPoints = new List<object>();
        /// <summary>
        /// These defaults survive only on instances made through the protected constructor or
        /// Create; the full constructor replaces all of them.
        /// </summary>
        private BoolEntry m_useEASlope = new BoolEntry(false);
        private SlopeEntry m_falseRidgeSlope = new SlopeEntry(0.0);
        private OptionEntry<FlowLineWaterDepthFormulaOption> m_formula = new OptionEntry<FlowLineWaterDepthFormulaOption>(FlowLineWaterDepthFormulaOption.Gallaway);
        private DistanceEntry m_maximumFilmDepth = new DistanceEntry(10.0);
        /// <summary>
        /// Stored as a ratio: 0.12 is multiplied by 100 in CalculateWaterDepthsForFlowline and
        /// compared with slopes in percent, that is 12%.
        /// </summary>
        private SlopeEntry m_maximumSlope = new SlopeEntry(0.12);
        /// <summary>
        /// Kept so CompleteConstruction can create entities later with the same factory that the
        /// constructor received.
        /// </summary>
        private IFeatureFactory m_flowlineFactory;

        protected FlowModelFromDTMAnalysisRule() { }
        static internal FlowModelFromDTMAnalysisRule Create() { return new FlowModelFromDTMAnalysisRule(); }
        /// <summary>
        /// Passes only civilModel to the base; the component argument is not used here.
        /// </summary>
        public FlowModelFromDTMAnalysisRule(CivilModel civilModel,
                                            FlowModelComponent flowModelComponent)
            : base(civilModel)
        { }

        /// <summary>
        /// Only rainfall, texture depth and flowline interval are stored as keyed entries; the
        /// other settings live in fields. Construction happens immediately at the end. When
        /// isTransient is true, no flow line entities or terrain model are created until
        /// CompleteConstruction runs.
        /// </summary>
        public FlowModelFromDTMAnalysisRule(CivilModel civilModel,
                                            FlowModelComponent flowmodelComponent,
                                            DTMEntity referenceDTMEntity,
                                            DoubleEntry rainfallIntensityEntry,
                                            DistanceEntry textureDepthEntry,
                                            OptionEntry<FlowLineWaterDepthFormulaOption> formulaEntry,
                                            DistanceEntry flowlineInterval,
                                            BoolEntry useEASlope,
                                            SlopeEntry falseRidgeSlope,
                                            DistanceEntry maximumFilmDepthEntry,
                                            SlopeEntry maximumSlope,
                                            IObjectTracker objectSpace,
                                            GeometricSpace geometricSpace,
                                            IFeatureFactory flowLineFeatureFactory,
                                            bool isTransient)
            : this(civilModel, flowmodelComponent)
        {
            m_flowlineFactory = flowLineFeatureFactory;

            // The target and reference must be registered before ConstructTarget runs, because
            // ConstructGeometry reads the DTM reference and AddFlowPoints reads the
            // FlowlineInterval entry.
            AddMandatoryOwnedTargetEntity((uint)TargetTags.TargetFlowModelComponent, flowmodelComponent);

            AddMandatoryReferenceEntity((uint)ReferenceTags.DTMEntity, referenceDTMEntity);


            AddEntry((uint)EntryTags.RainfallIntensity, rainfallIntensityEntry);
            AddEntry((uint)EntryTags.TextureDepth, textureDepthEntry);

            AddEntry((uint)EntryTags.FlowlineInterval, flowlineInterval);

            m_useEASlope = useEASlope;
            m_falseRidgeSlope = falseRidgeSlope;
            m_formula = formulaEntry;

            m_maximumFilmDepth = maximumFilmDepthEntry;
            m_maximumSlope = maximumSlope;

            ConstructTarget(objectSpace, geometricSpace, flowLineFeatureFactory, flowmodelComponent, isTransient);
        }

        /// <summary>
        /// Only affects results if called before ridge points are first generated, since
        /// ConstructGeometry reads UserPoints only at that time.
        /// </summary>
        public void AddUserPoint(PointEntity ridge)
        {
            m_userPoints.Add(ridge);
        }

        /// <summary>
        /// Every element must be a PointEntity; any other object casts to null in ConstructGeometry
        /// and its Coordinates access throws.
        /// </summary>
        public IList UserPoints
        {
            get
            {
                return m_userPoints;
            }
            set
            {
                m_userPoints = value;
            }

        }
        /// <summary>
        /// Returns null when no DTM reference is registered; CheckIntegrity reports that case.
        /// </summary>
        public DTMEntity ReferenceDTMEntity { get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMEntity); } }


        /// <summary>
        /// Throws if ReferenceDTMEntity is null, so callers such as ConstructGeometry check the
        /// reference first.
        /// </summary>
        public DTM InternalDTM
        {
            get
            {
                return this.ReferenceDTMEntity.DTM;
            }
        }

        /// <summary>
        /// These getters use "as", so they return null both for a missing entry and for an entry of
        /// another type.
        /// </summary>
        public DoubleEntry RainfallIntensity
        { get { return GetEntry((uint)EntryTags.RainfallIntensity) as DoubleEntry; } }
        public DistanceEntry TextureDepth
        { get { return GetEntry((uint)EntryTags.TextureDepth) as DistanceEntry; } }
        public DistanceEntry FlowlineInterval
        { get { return GetEntry((uint)EntryTags.FlowlineInterval) as DistanceEntry; } }
        public BoolEntry UseEASlope { get { return m_useEASlope; } }
        public SlopeEntry FalseRidgeSlope { get { return m_falseRidgeSlope; } }
        public OptionEntry<FlowLineWaterDepthFormulaOption> Formula { get { return m_formula; } }
        public LinearEntity3d[] TargetFlowLines { get; private set; }

        public DistanceEntry MaximumFilmDepth { get { return m_maximumFilmDepth; } }
        public SlopeEntry MaximumSlope { get { return m_maximumSlope; } }

        /// <summary>
        /// Prefers the holder's object; otherwise it falls back to the entity registered under the
        /// target tag.
        /// </summary>
        public FlowModelComponent TargetFlowModelComponent
        {
            get
            {
                if (m_targetComponentHolder.ObjectReference == null)
                    return GetTargetEntity<FlowModelComponent>((uint)TargetTags.TargetFlowModelComponent); else
                    return m_targetComponentHolder.ObjectReference as FlowModelComponent;
            }
        }

        /// <summary>
        /// Computes ridge points and flow lines lazily, each only when its cache is null. It
        /// creates entities unless transient, then re-registers fmc. Every path returns true.
        /// </summary>
        private bool ConstructGeometry(IObjectTracker objectSpace, IFeatureFactory flowLineFeatureFactory, FlowModelComponent fmc, bool isTransisent)
        {

            if (GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMEntity) != null)
            {
                DTM selectedDtm = this.InternalDTM;   //  extract the selected context 

                // User points are appended after the DTM ridge points, and only on this first
                // generation.
                if (m_ridgePoints == null)
                {
                    m_ridgePoints = GenerateRidgeLineCentrePoints(selectedDtm);

                    //Points added at the start of Analyis
                    foreach (var ent in UserPoints)
                    {
                        m_ridgePoints.Add((ent as PointEntity).Coordinates);
                    }
                }
                // Evaluate nulls m_flowLines to force this branch while keeping the cached ridge
                // points.
                if ((m_flowLines == null) && (m_ridgePoints != null))
                {
                    m_flowLines = CalculateFlowLines(m_ridgePoints, selectedDtm);
                    // Transient (preview) construction keeps only the computed lines;
                    // CompleteConstruction creates the entities afterwards.
                    if (!isTransisent)
                        ConstructFlowLineEntities(objectSpace, flowLineFeatureFactory, fmc,false);
                }
            }
            // Replaces whatever is under the target tag with fmc as a driven target, including the
            // owned registration made in the constructor.
            if (fmc != null)
            {

                RemoveTargetEntities((uint)TargetTags.TargetFlowModelComponent);
                AddDrivenTargetEntity((uint)TargetTags.TargetFlowModelComponent, fmc);
            }
            return true;
        }
        /// <summary>
        /// Point entities add their coordinate directly. A linear entity with a line-string base
        /// adds its vertices through AddFlowPoints; any other linear entity is stroked first at
        /// CHORDTOLERANCE. m_ridgePoints must be non-null, and ent must be a point or linear
        /// entity, otherwise lin3d is null.
        /// </summary>
        private void AddUserPoint(object ent)
        {
            var v = ent as PointEntity;
            if (v != null)
            {
                m_ridgePoints.Add(v.Coordinates);
                return;
            }
            var lin3d = (ent as LinearEntity3d);
            var ls = lin3d.BaseGeometry as LineString3d;
            if (ls != null)
            {
                AddFlowPoints(m_ridgePoints, ls.GetVertices());
                return;
            }
            var strok = lin3d.GetStrokedGeometry(CHORDTOLERANCE, true) as LineString3d;
            if (strok != null)
            {
                AddFlowPoints(m_ridgePoints, strok.GetVertices());
            }

        }
        /// <summary>
        /// Matching key for a flow line: XY start point (Z zeroed so elevation is ignored) plus
        /// start direction. An existing entity gives the tangent at its start point; new points
        /// give the direction of the first segment. The Entity field doubles as the unused flag,
        /// and MarkUsed clears it.
        /// </summary>
        class FlowEntityId : IEquatable<FlowEntityId>, IComparable<FlowEntityId>
        {
            private DPoint3d m_pt;
            private double m_direction;
            private FlowLineEntity m_flowEnt;
            /// <summary>
            /// XY tolerance for start points; Equals separately allows 0.01 radians of direction
            /// difference.
            /// </summary>
            public const double Tolerance = 0.001;
            public FlowEntityId(FlowLineEntity flowEnt)
            {
                var linPt = ((flowEnt.ReferencedEntity as LinearEntity3d).BaseGeometry.StartPoint);
                m_flowEnt = flowEnt;
                m_pt = linPt.Coordinates;
                // Directions are stored as positive angles; Equals normalises their difference
                // around zero, so 6.282 and 0.0 radians differ by about -0.001 and still match.
                m_direction = linPt.TangentDirection.NormalizeRadiansToPositive();
                m_pt.Z = 0;
            }
            /// <summary>
            /// pts needs at least two points to form the first segment. An id built this way has no
            /// entity, so it reports IsUsed as true.
            /// </summary>
            public FlowEntityId(DPoint3d[] pts)
            {
                m_pt = pts[0];
                m_pt.Z = 0;
                m_direction = (pts[1] - pts[0]).AngleXY.Radians.NormalizeRadiansToPositive();
            }
            public bool IsUsed
            {
                get
                {
                    return m_flowEnt == null;
                }
            }
            public void MarkUsed() { m_flowEnt = null; }
            public DPoint3d StartPoint
            {
                get
                {
                    return m_pt;
                }
            }
            public FlowLineEntity Entity
            {
                get
                {
                    return m_flowEnt;
                }
            }

            public override int GetHashCode()
            {
                return m_pt.GetHashCode() ^ m_direction.GetHashCode();
            }

            /// <summary>
            /// Tolerant equality: start points within 0.001 in XY and directions within 0.01
            /// radians after wrap-around.
            /// </summary>
            public bool Equals(FlowEntityId other)
            {
                return Math.Abs((m_direction - other.m_direction).NormalizeRadiansAroundZero()) < 0.01 && m_pt.IsWithinToleranceXY(other.m_pt, Tolerance);
            }

            /// <summary>
            /// Orders exactly by X, then Y, then signed direction difference. The ascending X order
            /// lets FindExisting stop early.
            /// </summary>
            public int CompareTo(FlowEntityId other)
            {
                if (m_pt.X < other.m_pt.X)
                    return -1;
                if (m_pt.X > other.m_pt.X)
                    return 1;
                if (m_pt.Y < other.m_pt.Y)
                    return -1;
                if (m_pt.Y > other.m_pt.Y)
                    return 1;
                double dir = (m_direction - other.m_direction).NormalizeRadiansAroundZero();
                if (dir < 0)
                    return -1;
                if (dir > 0)
                    return 1;
                return 0;
            }
        }
        /// <summary>
        /// Find existing flowline entity corresponding to this one and assign it to the 'match'
        /// </summary>
        private FlowLineEntity FindExisting(List<FlowEntityId> currentFlowLines, DPoint3d[] pts)
        {
            FlowEntityId toFind = new FlowEntityId(pts);
            double toleranceTest = pts[0].X + FlowEntityId.Tolerance;
            foreach (var flowEnt in  currentFlowLines)
            {
                if (flowEnt.StartPoint.X > toleranceTest)
                    break;
                if (!flowEnt.IsUsed && flowEnt.Equals(toFind))
                {
                    var match = flowEnt.Entity;
                    flowEnt.MarkUsed();

                    return match;
                }
            }
            return null;
        }
        /// <summary>
        /// Creates flowline entities (which must be contained by the flow model component.
        /// </summary>
        /// <returns>True if flow lines were processed, false if there were none</returns>
        private bool ConstructFlowLineEntities(IObjectTracker objectSpace, IFeatureFactory flowLineFeatureFactory, FlowModelComponent fmc, bool append)
        {
            if (m_flowLines.Count <= 0)
            {
                // With no lines and a full regeneration, every existing flow line is deleted and
                // persisted before returning false.
                if (!append)
                {
                    // we are regenerating, but it clear the current lines, so must delete the old lines
                    foreach (var oldLine in fmc.GetFinalLinearEntities())
                    {
                        FlowLineEntity flowEnt = oldLine.GeometricComponentRelationEmbedding as FlowLineEntity;
                        objectSpace.MarkForDeletion(flowEnt.ReferencedEntity);
                        objectSpace.PersistChanges(flowEnt.ReferencedEntity);
                    }
                }
                return false;
            }
            List<FlowEntityId> remainingFlowEnts = null;

            if (fmc != null && !append)
            {
                remainingFlowEnts = new List<FlowEntityId>();
                foreach (var linentity in fmc.GetFinalLinearEntities())
                {
                    FlowLineEntity origFlowEnts = linentity.GeometricComponentRelationEmbedding as FlowLineEntity;
                    remainingFlowEnts.Add(new FlowEntityId(origFlowEnts));
                }
                remainingFlowEnts.Sort();
            }

            // Counts only newly created entities and restarts at 1 on each call.
            int featureId = 0;

            IExtendedLinearEntity3dFactory lineFact = fmc.GetFeaturizedLinearEntity3dFactory("flow", flowLineFeatureFactory);
            bool someMaximumSlopePercentExceeded = false;
            bool anyNegativeSlopesDetected = false;

            foreach (var pts in m_flowLines)
            {
                // Current settings are the defaults per line; a matched entity overrides formula
                // and rainfall so regenerated lines keep their own values.
                FlowLineWaterDepthFormulaOption formula = this.Formula.Value;
                double rainfallIntensity = this.RainfallIntensity.Value;
                DistanceEntry textureEntry = this.TextureDepth;
                SlopeEntry maximumSlope = m_maximumSlope;

                FlowLineEntity existingFlowEntity = null;
                if (remainingFlowEnts != null)
                { 
                    existingFlowEntity = FindExisting(remainingFlowEnts, pts);
                    if (existingFlowEntity != null)
                    {
                        formula = existingFlowEntity.WaterDepthFormulaUsed;
                        rainfallIntensity = existingFlowEntity.RainfallIntensity;
                    }
                }
                // The shared ref flag is what suppresses repeats of the maximum-slope warning
                // across all lines in this call. Each result point keeps the input XY, and its Z
                // holds water depth instead of elevation.
                DPoint3d[] results = (CalculateWaterDepthsForFlowline(pts, textureEntry, rainfallIntensity, formula, UseEASlope.Value, maximumSlope.Value, ref anyNegativeSlopesDetected));
                LineString3d ls3d;


                // Depths are checked only until the first line exceeds MaximumFilmDepth; a single
                // error is reported after the loop.
                if (!someMaximumSlopePercentExceeded)
                {
                    for (int index = 0; index < results.Length; index++)
                    {
                        if (results[index].Z > MaximumFilmDepth.Value)
                        {
                            someMaximumSlopePercentExceeded = true;
                            break;
                        }
                    }
                }
                ls3d = new LineString3d(results);
                if(existingFlowEntity != null)
                {
                    LinearEntity3d orig = existingFlowEntity.ReferencedEntity as LinearEntity3d;
                    // The geometry is reassigned and persisted only when it differs by more than
                    // 1e-8, which avoids needless writes for unchanged lines.
                    if (!orig.BaseGeometry.Equals(ls3d, 0.00000001))
                    {
                        orig.AssignGeometry(ls3d);
                        objectSpace.PersistChanges(orig);
                    }
                    // Clearing ls3d stops a matched line from also being created as a new entity
                    // below.
                    ls3d = null;            // we must have the the same flowlines otherwise this would be non-null
                }
                if (ls3d != null)
                {
                    LinearEntity3d entline = lineFact.CreateLinearEntity3d(ls3d, true, true);
                    featureId++;
                    entline.SetRepresentionOf(fmc);
                    FlowLineEntity flowEnt = new FlowLineEntity(entline, this.Formula.Value, this.RainfallIntensity.Value, featureId);
                    fmc.Add(flowEnt, entline);
                }
            }
            // Old entities that no new line matched no longer have a grade line, so they are
            // deleted.
            if (remainingFlowEnts != null)
            {
                foreach (var origFlowEnt in remainingFlowEnts)
                {
                    if (!origFlowEnt.IsUsed)
                    {
                        objectSpace.MarkForDeletion(origFlowEnt.Entity.ReferencedEntity);
                        objectSpace.PersistChanges(origFlowEnt.Entity.ReferencedEntity);
                    }
                }
            }
            if (someMaximumSlopePercentExceeded)
            {
                NotificationManager.OutputErrorMessage(FormatMeterToMasterUnit(MaximumFilmDepth.Value));
            }
            return true;
        }
        /// <summary>
        /// Both the formatting provider and the format settings are looked up under the same key,
        /// so the number and the unit symbol come from one format definition. They are inserted
        /// into the localized "FlatSlopeError" text.
        /// </summary>
        private string FormatMeterToMasterUnit(double valueInMeter)
        {
            // Formatting the value.
            string valueAsString = FormattingProvidersManager.Instance["{FBC1D0E6-22FA-4219-B464-4A605CBABD3C}"].FormatValue(valueInMeter, 0);

            // Get the master unit symbol from the format settings
            IECInstance formatSetting = FormatSettingsManager.Instance["{FBC1D0E6-22FA-4219-B464-4A605CBABD3C}"].GetSettings();
            string masterUnitSymbol = formatSetting["MasterUnitSymbol"].StringValue;

            // The final message, include the Distance and the master unit symbol.
            string message = string.Format(StringLocalizer.Instance.GetLocalizedString("FlatSlopeError"), valueAsString, masterUnitSymbol);

            return message;
        }
        /// <summary>
        /// Finishes a transient construction: creates entities from the flow lines computed earlier
        /// and then the terrain model. m_flowLines must still be non-null.
        /// </summary>
        public void CompleteConstruction(IObjectTracker os)
        {
            GeometricSpace geomSpace = this.TargetFlowModelComponent.GeometricSpace;
            ConstructFlowLineEntities(os, m_flowlineFactory, TargetFlowModelComponent,false);
            ConstructTerrainModel(os, geomSpace, m_flowlineFactory, TargetFlowModelComponent);
        }

        /// <summary>
        /// Returns null for a null entity or one whose base geometry is not a line string;
        /// otherwise each vertex is draped in order.
        /// </summary>
        private List<DPoint3d> GetDrapedGeometryForLine(LinearEntity3d linEnt3d)
        {
            if (linEnt3d == null)
                return null;
            var ls3d = linEnt3d.BaseGeometry as LineString3d;
            if (ls3d == null)
                return null;

            var existingPoints = new List<DPoint3d>(ls3d.Vertices);
            return GetDrapedGeometryForPoints(existingPoints);
        }

        /// <summary>
        /// Returns null when the reference DTM has no terrain. Each output point is the DTM's
        /// draped result for the matching input point, in the same order.
        /// </summary>
        private List<DPoint3d> GetDrapedGeometryForPoints(List<DPoint3d> existingPoints)
        {
            var drapedPts = new List<DPoint3d>();
            DTM dtm = this.ReferenceDTMEntity.DTM;
            if (dtm == null)
                return null;

            foreach (var point in existingPoints)
            {
                var dtmDrapedPoint = dtm.DrapePoint(point);
                drapedPts.Add(dtmDrapedPoint.Coordinates);
            }
            return drapedPts;
        }
        /// <summary>
        /// Index 0 of each output stays 0. For segment i the drop is prevZ - currZ and the length
        /// is the XY distance. With useEASlopes true, the slope is the area-based
        /// 2*area/length²*100; with false, it is drop/length*100. Example for Z 10, 9, 7 at X 0,
        /// 10, 20: areas are 5 and 5+(2*10+10)=35, lengths 10 and 20. The true case gives 10% and
        /// 17.5%, the false case 10% and 20%. Returns pts.Length-1, or 0 for fewer than two points.
        /// </summary>
        static int CalculateSlopes(DPoint3d[] pts, bool useEASlopes, out double[] Slopes, out double[] cumulativeLengths, out double[] areaUnderProfile)
        {
            double totalLength = 0;
            double areaUnder = 0;
            Slopes = new double[pts.Length];
            cumulativeLengths = new double[pts.Length];
            areaUnderProfile = new double[pts.Length];
            int numCalculated = 0;
            for (int index = 1; index < pts.Length; index++)
            {
                double currElev = pts[index].Z;
                double previousElev = pts[index - 1].Z;

                double elevChange = previousElev - currElev;
                double length = pts[index - 1].DistanceXY(pts[index]);

                double area = (length * elevChange) / 2;
                double elevChangeFromStart = previousElev - currElev;
                double distFromStart = pts[0].DistanceXY(pts[index - 1]);

                double areaFromStart = (elevChangeFromStart * distFromStart) + area;

                areaUnder += areaFromStart;
                totalLength += length;

                double BarberGreaneSlope = 0;
                double EASlope = 0;
                if (length != 0)
                    EASlope = elevChange / length;
                if (totalLength > 0)
                    BarberGreaneSlope = ((areaUnder / totalLength) * 2 / totalLength) * 100;

                if (useEASlopes)
                    Slopes[index] = BarberGreaneSlope;
                else
                    Slopes[index] = EASlope * 100.0;

                cumulativeLengths[index] = totalLength;
                areaUnderProfile[index] = areaUnder;
                ++numCalculated;
            }
            return numCalculated;
        }
         /// <summary>
         /// Computes both depth profiles at once, using the cumulative XY length at each vertex.
         /// Output Z is the formula result divided by 1000, and the first point has depth 0.
         /// Returns 0 when there are fewer than two points, leaving only point 0 set; original must
         /// not be empty.
         /// </summary>
         public static int CalculateRRLAndGallawayWaterDepthsAlongFlowline(DPoint3d[] original, out DPoint3d[] rrl,
            out DPoint3d[] gallaway, out double[] Slopes, out double[] cumulativeLengths, out double[] areaUnderProfile,
            DistanceEntry textureEntry, double rainfallIntensity, bool useEASlopes)
        {
            rrl = new DPoint3d[original.Length];
            gallaway = new DPoint3d[original.Length];

            Array.Copy(original, rrl, original.Length);
            Array.Copy(original, gallaway, original.Length);

            rrl[0].Z = 0;
            gallaway[0].Z = 0;

            double depth = textureEntry.Value;

            depth *= 1000;
            if (CalculateSlopes(original, useEASlopes, out Slopes, out cumulativeLengths, out areaUnderProfile) == 0)
                return 0;



            for (int index = 1; index < original.Length; index++)
            {
                double slope = Slopes[index];
                double length = cumulativeLengths[index];

                // Uphill slopes are clamped to 0; both formulas then give a depth of 0.
                if (slope < -0.000001)
                    slope = 0.0;

                double result = CalculateGallawayForPoint(slope, length, textureEntry, rainfallIntensity);

                if(result < 0.0)
                {
                    if(result + depth < 0.0)
                        NotificationManager.OutputMessage(StringLocalizer.Instance.GetLocalizedString("WarningNegativeWaterDepth"));
                    result = 0.0;
                }
                gallaway[index].Z = result / 1000;

                result = CalculateRoadResearchLabForPoint(slope, length, rainfallIntensity);
                if (result < 0.0)
                {
                    StringLocalizer.Instance.GetLocalizedString("WarningNegativeWaterDepth");
                    result = 0.0;
                }
                rrl[index].Z = result / 1000;
            }
            return rrl.Length;
        }
        /// <summary>
        /// Returns a copy of pts with Z replaced by water depth, where the first point is 0 and
        /// each value is the formula result divided by 1000. The formula's length argument is the
        /// accumulated profile area from CalculateSlopes, not the cumulative length. Uphill
        /// segments raise one error per line and count as flat.
        /// </summary>
        public DPoint3d[] CalculateWaterDepthsForFlowline(DPoint3d[] pts, DistanceEntry textureEntry, double rainfallIntensity, FlowLineWaterDepthFormulaOption formula,
            bool useEASlope, double maximumSlope, ref bool maximumSlopePercentWarningShown)
        {
            DPoint3d[] result = new DPoint3d[pts.Length];
            pts.CopyTo(result, 0);
            double areaUnderProfile = 0;
            result[0].Z = 0;
            double prevElev = pts[0].Z;

            double[] Slopes, cumulativeLengths, areaUnder;

            bool validWaterDepthDetected = false;
            bool negativeSlopeDetected = false;
            double maxSlopePercent = maximumSlope * 100;
            CalculateSlopes(pts, useEASlope, out Slopes, out cumulativeLengths, out areaUnder);
            for (int index = 1; index < pts.Length; index++)
            {
                double currElev = pts[index].Z;
                double slope = Slopes[index];
                if (slope < -0.000001)
                {
                    if(!negativeSlopeDetected)
                    {
                        // The uphill message quotes the previous vertex's elevation and the line's
                        // start elevation.
                        NotificationManager.OutputErrorMessage(string.Format(StringLocalizer.Instance.GetLocalizedString("UphillSlopeWarning"), prevElev.ToString(), pts[0].Z.ToString()));
                    }
                    negativeSlopeDetected = true;
                    slope = 0.0;
                }
                // Checks the unclamped slope against the percent limit and skips the first
                // segment. The ref flag limits this warning to once across every line sharing it.
                if(Slopes[index] > maxSlopePercent && index > 1 && !maximumSlopePercentWarningShown)
                {
                    NotificationManager.OutputMessage(string.Format(StringLocalizer.Instance.GetLocalizedString("SlopeWarning"), maxSlopePercent.ToString()));
                    maximumSlopePercentWarningShown = true;
                }

                areaUnderProfile = areaUnder[index];

                if (formula == FlowLineWaterDepthFormulaOption.Gallaway)
                {
                    double results = CalculateGallawayForPoint(slope, areaUnderProfile, textureEntry, rainfallIntensity);
                    if (results < 0.0)
                    {
                        // For Gallaway, the negative-depth warning appears at most once per line
                        // and only when the result is below minus the texture depth (in the scaled
                        // units). Any negative result is clamped to 0.
                        if (results < -textureEntry.Value*1000 && !validWaterDepthDetected)
                        {
                            NotificationManager.OutputMessage(StringLocalizer.Instance.GetLocalizedString("WarningNegativeWaterDepth"));
                            validWaterDepthDetected = true;
                        }
                        results = 0.0;
                    }
                    result[index].Z = results / 1000;
                }
                else
                {
                    // For the road research formula, every negative result is reported and
                    // clamped.
                    double results = CalculateRoadResearchLabForPoint(slope, areaUnderProfile, rainfallIntensity);
                    if (results < 0.0)
                    {
                    NotificationManager.OutputMessage(StringLocalizer.Instance.GetLocalizedString("WarningNegativeWaterDepth"));
                    validWaterDepthDetected = true;
                    results = 0.0;
                    }
                    result[index].Z = results / 1000;
                }
                prevElev = currElev;
            }
            return result;
        }

        public static double CalculateGallawayForPoint(double slope, double length, DistanceEntry textureEntry, double rainfallIntensity)
        {
            double depth = textureEntry.Value;

            double I = rainfallIntensity * 1000;
            double L = length;
            double S = slope;
            double N = depth * 1000;

            double resultN = Math.Pow(N, 0.11);
            double resultL = Math.Pow(L, 0.43);
            double resultI = Math.Pow(I, 0.59);
            double resultS = Math.Pow(S, 0.42);

            if (double.IsNaN(resultN) || double.IsNaN(resultL) || double.IsNaN(resultI) || double.IsNaN(resultS))
                return 0;

            double firstMult = 0.103 * resultL * resultI;
            if (N != 0)
                firstMult *= resultN;

            double div = resultS;
            double result = 0;
            if (div != 0)
                result = (firstMult / div) - N;

            return result;
        }

        public static double CalculateRoadResearchLabForPoint(double slopePercent, double length, double rainfallIntensity)
        {
            double I = rainfallIntensity * 1000;
            double L = length * I;
            double S = slopePercent / 100;

            double firstMult = Math.Pow(L, 0.5);
            double secondMult = Math.Pow(S, 0.2);

            double result = 0;
            if (secondMult != 0)
                result = (0.046 * firstMult) / secondMult;
            return result;
        }

        void ConstructTarget(IObjectTracker objectTracker, GeometricSpace geomSpace, IFeatureFactory flowLineFeatureFactory, FlowModelComponent fmc, bool isTransients)
        {
            if (!ConstructGeometry(objectTracker, flowLineFeatureFactory, fmc, isTransients))
            {
                NotificationManager.OutputMessage(StringLocalizer.Instance.GetLocalizedString("Unabletocalculateflowlines"));
                return;
            }
            // Transient previews skip the terrain model; CompleteConstruction builds it later.
            if (!isTransients)// only construct the terrain model once it loses its preview state
            {
                ConstructTerrainModel(objectTracker, geomSpace, flowLineFeatureFactory, fmc);
            }
        }

        /// <summary>
        /// Marks the new terrain entity as a representation of the component and adds it there, so
        /// the component owns both the flow lines and their terrain.
        /// </summary>
        private void ConstructTerrainModel(IObjectTracker os, GeometricSpace geomSpace, IFeatureFactory flowLineFeatureFactory, FlowModelComponent fmc)
        {
            var terrainModelRule = CreateTerrainModel(os, geomSpace, this, ReferenceDTMEntity, null, flowLineFeatureFactory);
            var DTMEnt = terrainModelRule?.TargetDTMEntity;
            DTMEnt.SetRepresentionOf(fmc);
            fmc.Add(DTMEnt);
        }

        /// <summary>
        /// Starts from an empty elements rule with no edge trimming. It adds the original DTM's
        /// hull, kept as an internal-construction line, as a tagged dynamic hull. It then builds
        /// ruled terrain from quick-string features, with the flow component as a dependent target,
        /// and persists the rule. Returns null only when no flow model rule is given or progress
        /// reports cancellation.
        /// </summary>
        private DTMEntityByElementsRule CreateTerrainModel(
                        IObjectTracker os,
                        GeometricSpace geomSpace,
                        FlowModelFromDTMAnalysisRule flowModelRule,
                        DTMEntity originalDTMEntity,
                        ProgressController progress,
                        IFeatureFactory flowLineFeatureFactory)
        {
            if (flowModelRule == null) return null;

            GeometricModel geomModel = geomSpace.GeometricModel;
            CivilModel civilModel = geomModel.CivilModel;
            ObjectKey targetFlowComponent = os.GetObjectKey(flowModelRule.TargetFlowModelComponent);
            DTMEntityByElementsRule dtmEntElemRule = null;
            LinearEntity3d strokedHullLine = null;

            if (dtmEntElemRule == null)
            {
                DTMEntityByElementsRuleParams dtmEleRules = DTMEntityByElementsRuleParams.DefaultParameters;
                dtmEleRules.EdgeTrimmingOption.Value = DTMEdgeOption.NoRemove;
                var entityFactory = flowModelRule.TargetFlowModelComponent.GetFeaturizedDTMEntityFactory("AquaplaningModel", flowLineFeatureFactory);
                dtmEntElemRule = DTMEntityByElementsRuleFactory.CreateRuleWithEmptyDTM(civilModel, entityFactory, dtmEleRules);

                ILinearEntity3dFactory lineFact = geomModel.ThreeDSpace.GetFeaturizedLinearEntity3dFactory();

                LinEnt3dByDTMEntityHullRule rule = new LinEnt3dByDTMEntityHullRule(civilModel, originalDTMEntity, lineFact);
                if (rule != null)
                {
                    strokedHullLine = rule.TargetLinearEntity3d;
                    rule.TargetLinearEntity3d.GeometryClass = GeometryClass.InternalConstruction;
                }
            }

            if (dtmEntElemRule != null)
            {
                dtmEntElemRule.AddWithSourceUserTag(strokedHullLine, DTMFeatureType.DynamicHull, (long)UserDefinedTagForHullLine.LINEARFLOWMODELBOUNDARY);
                IList<ObjectKey> dependantTargets = new List<ObjectKey>();

                dependantTargets.Add(targetFlowComponent);

                bool resultedPullalong = false;

                DTMEntityByElementsRule.CreateRuledTerrain(dtmEntElemRule.TargetDTMEntity, dtmEntElemRule, dependantTargets, DTMFeatureType.QuickString, civilModel, os, progress, out resultedPullalong);
         
                // ConstructTerrainModel passes a null progress, so cancellation is only checked
                // for other callers.
                if (progress != null)
                {
                    if (progress.Cancelled)
                        return null;
                }
                os.PersistChanges(dtmEntElemRule);
            }
            return dtmEntElemRule;
        }


        /// <summary>
        /// Replaces every entity under the target tag with the given one as a driven target.
        /// </summary>
        protected void SetTargetEntity(GeometricEntity target)
        {
            RemoveTargetEntities((uint)TargetTags.TargetFlowModelComponent);
            AddDrivenTargetEntity((uint)TargetTags.TargetFlowModelComponent, target);
        }

        public override EvaluationMode EvaluationMode { get { return EvaluationMode.Construct; } }
        /// <summary>
        /// A caller may preset the lines; ConstructGeometry only recomputes them when this is null.
        /// </summary>
        public List<DPoint3d[]> FlowLines { get { return m_flowLines; } set { m_flowLines = value; } }

        /// <summary>
        /// Both cases are logged as errors, since construction cannot proceed without the DTM or
        /// rainfall.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (this.ReferenceDTMEntity == null)
                report.AddLog(true, this, " : Missing DTM Component.");
            if (this.RainfallIntensity == null)
                report.AddLog(true, this, " : Missing Rainfall Intensity.");

        }

        /// <summary>
        /// Traces one downhill grade line per start point. A ConcurrentBag does not keep insertion
        /// order, so the result may be ordered differently from ridgePoints. Matching in
        /// ConstructFlowLineEntities uses start points, not positions.
        /// </summary>
        public List<DPoint3d[]> CalculateFlowLines(List<DPoint3d> ridgePoints, DTM selectedDtm)
        {

            ConcurrentBag<DPoint3d[]> calculatedFlowLines = new ConcurrentBag<DPoint3d[]>();
            Action<DPoint3d> action = delegate (DPoint3d startPt)
            {
                DPoint3d[] pts = selectedDtm.GradeLine(startPt);
                calculatedFlowLines.Add(pts);
            };

            foreach (var startPt in ridgePoints)
            {
                action(startPt);
            }
            return calculatedFlowLines.ToList();
        }
        /// <summary>
        /// Browses the DTM's ridge lines, treating slopes below the false-ridge slope setting per
        /// CivilDTM. Each ridge polyline becomes start points through AddFlowPoints. The callback
        /// returns true for every line. Returns null when the DTM is null.
        /// </summary>
        private List<DPoint3d> GenerateRidgeLineCentrePoints(DTM referenceDTM)
        {
            List<DPoint3d> pts;
            if (referenceDTM != null)
            {
                pts = new List<DPoint3d>();
                CivilDTM.BrowseRidgeOrSumpLines(referenceDTM, DTMDynamicFeatureType.Ridge, m_falseRidgeSlope.Value,
                    delegate (DTMDynamicFeatureType featureType, DPoint3d[] points, object arg)
                    {
                        AddFlowPoints(pts, points);
                        return true;
                    }, this);

                return pts;
            }
            return null;
        }

        /// <summary>
        /// With a positive interval, the polyline is stroked at that step. Otherwise it yields the
        /// first vertex, each segment midpoint and the last vertex. For example, (0,0), (10,0),
        /// (10,6) gives (0,0), (5,0), (10,3), (10,6).
        /// </summary>
        private void AddFlowPoints(List<DPoint3d> pts, DPoint3d[] linearPoints)
        {
            if (FlowlineInterval.Value > 0)
            {
                var ls = LineString3d.Create1(linearPoints);
                LinearPointCollection points = ls.StrokeByStep(FlowlineInterval.Value);
                pts.AddRange(points.GetVertices());
            }
            else
            {
                pts.Add(linearPoints.First());
                for (int i = 0; i < linearPoints.Length - 1; ++i)
                {
                    DPoint3d mid = 0.5 * (linearPoints[i] + linearPoints[i + 1]);
                    pts.Add(mid);
                }
                pts.Add(linearPoints.Last());
            }
        }

        /// <summary>
        /// Only additions or other non-deletion changes to the point relationship trigger
        /// evaluation. Removing a point does not, so its flow line remains. Embedded changes, other
        /// relationships, linear elements and flow line entities, the kinds of object this rule
        /// writes, are ignored.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (!base.HasImpact(changeInfo))
                return false;
            if (changeInfo.IsOnEmbedded)
                return false;
            if (changeInfo.IsOnRelationship)
            {
                ECObjects.Schema.IECRelationshipClass changedRelationClass = changeInfo.RelationshipChangeInfo.RelationClass;
                if (changedRelationClass.Name == "FlowModelFromDTMRule__PointEntity")
                {
                    if (changeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.Deleted)
                        return false; // Don't regenerate if a ridge points are removed
                    // could also be a local intent update or if a point is added within the occurrence
                    return true;
                }
                return false;
            }

            if (changeInfo.ObjectType.IsSubclassOf(typeof(LinearElement)))
                return false;
            if (changeInfo.ObjectType == typeof(FlowLineEntity))
                return false;

            return true;
        }

        /// <summary>
        /// Only added point relationships and added embedded objects are treated as incremental;
        /// any other change leads to full regeneration. Added points are also appended to
        /// m_ridgePoints, so later regenerations include them.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            bool foundChanges = false;
            List<DPoint3d> addedPoints = new List<DPoint3d>();
            foreach (ObjectChangeInfo changeEvent in changeEvents)
            {
                if (changeEvent.IsOnRelationship)
                {
                    ECObjects.Schema.IECRelationshipClass changedRelationClass = changeEvent.RelationshipChangeInfo.RelationClass;
                    if(changedRelationClass.Name =="FlowModelFromDTMRule__PointEntity")
                    {
                        if(changeEvent.RelationshipChangeInfo.Action == ChangeSetElementState.Added)
                        {
                            if (m_ridgePoints == null)
                                m_ridgePoints = new List<DPoint3d>();
                            var targetEntity = changeEvent.RelationshipChangeInfo.TargetCLRObject as PointEntity;
                            m_ridgePoints.Add(targetEntity.Coordinates);
                            addedPoints.Add(targetEntity.Coordinates);
                        }
                        else
                        {
                            foundChanges = true;
                            break;
                        }
                    }
                    else
                    {
                        foundChanges = true;
                        break;
                    }
                }
                else if(changeEvent.IsOnEmbedded)
                {
                    if (changeEvent.EmbeddedObjectChange.Action != ChangeSetElementState.Added)
                    {
                        foundChanges = true;
                        break;
                    }
                }
                else
                {
                    foundChanges = true;
                    break;
                }
            }
            if(foundChanges)
            {
                // Full regeneration reuses the cached ridge points and recomputes only the flow
                // lines. It uses a factory built from the component's object settings instead of
                // m_flowlineFactory.
                IFeatureFactory flowlineFactory = new DefaultFeatureFactory { ObjectSettings = TargetFlowModelComponent.ObjectSettings };
                m_flowLines = null;
                ConstructGeometry(objectSpace, flowlineFactory, TargetFlowModelComponent,false);
            }
            else if (m_ridgePoints != null)
            {
                IFeatureFactory flowlineFactory = new DefaultFeatureFactory { ObjectSettings = TargetFlowModelComponent.ObjectSettings };
                // Appends lines only for the added points, leaving existing entities untouched.
                // With no added points the line list is empty and nothing is created. m_flowLines
                // is cleared afterwards so the next full construction recomputes every line.
                m_flowLines = CalculateFlowLines(addedPoints, ReferenceDTMEntity.DTM);
                ConstructFlowLineEntities(objectSpace, flowlineFactory, TargetFlowModelComponent, true);
                objectSpace.PersistChanges(TargetFlowModelComponent);
                m_flowLines = null;
            }
            // Every path reports success, including when no work was done.
            return new RuleEvaluationReport(RuleProcessingStatus.Successful);
        }
    }
}
