/*
 * Drapes a start point onto a terrain model, traces a path over the surface from there, and stores
 * the result in an owned DTMSlopeTraceComponent, along with start, end and difference elevation
 * entries. The path is either a maximum ascent or descent, or a path of fixed slope and length;
 * for a fixed slope the candidate nearest a near point is kept. ConstructTarget runs on
 * construction and again from Evaluate. It first deletes the component's earlier lines and points,
 * then calls the method-specific routine. That routine runs a terrain trace whose callback fills
 * the shared parallel lists m_points and m_dynamicFeatures, and CalculateElevations then reads
 * those lists. If no trace results, ConstructTempTrace adds an UnDefined placeholder line.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;
using System.Collections.Generic;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;
using Bentley.Civil;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.TerrainModel.ContentManagement;
using Component = Bentley.RalmeNo.Model.Component;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using System.Windows.Forms;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.GeometryModel.ContentManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    public class DTMSlopeTraceRule : EnhancedRule
    {
        #region Private Members

        /// <summary>
        /// Numeric keys under which entries are stored with AddEntry and read back with GetEntry,
        /// always cast to uint; tags 1 to 3 hold user inputs and tags 4 to 6 hold values this rule
        /// calculates.
        /// </summary>
        enum EntryTags
        {
            MinimumDepth = 1,
            ConstantSlope = 2,
            Length = 3,
            StartElevation = 4,
            EndElevation = 5,
            ElevationDifference = 6
        }

        /// <summary>
        /// Keys for referenced entities: the DTM and start point are added as mandatory references,
        /// the near point as a non-mandatory one.
        /// </summary>
        enum ReferenceTags
        {
            DTMEntity = 1,
            StartPoint = 2,
            NearPoint = 3
        }

        /// <summary>
        /// Key of the single owned target entity that receives all generated trace, pond and low
        /// point entities.
        /// </summary>
        enum TargetTags
        {
            DTMSlopeTraceComponent = 1
        }

        #endregion Private Members

        /// <summary>
        /// Default constructor
        /// </summary>
        protected DTMSlopeTraceRule() : base() { }

        /// <summary>
        /// Internal method for creating DTMSlopeTraceRule instance.
        /// </summary>
        /// <returns> DTMSlopeTraceRule instance </returns>
        internal static DTMSlopeTraceRule Create()
        {
            // Uses the parameterless constructor, which itself adds none of the entries,
            // references or target that the full constructor sets up.
            return new DTMSlopeTraceRule();
        }

        /// <summary>
        /// Creates a DTMSlopeTraceRule instance.
        /// </summary>
        /// <param name="civModel"> The civil model. </param>
        /// <param name="geometricSpace"> Containing geometric space. </param>
        /// <param name="dtmEntity"> Reference DTM. </param>
        /// <param name="method"> Method to trace point slope. </param>
        /// <param name="startPoint"> Start point entity. </param>
        /// <param name="nearPoint"> Near point entity. </param>
        /// <param name="direction"> Trace direction, upwards or downards. </param>
        /// <param name="constantSlope"> constant slope. </param>
        /// <param name="length"> Trace length. </param>
        /// <param name="minimumDepth"> minimum depth for maximum slope trace. </param>
        public DTMSlopeTraceRule(Bentley.RalmeNo.Model.CivilModel civModel, GeometricSpace geometricSpace, DTMEntity dtmEntity, SlopeTraceMethod method, PointEntity3d startPoint, PointEntity3d nearPoint, OptionEntry<SlopeDirection> direction, SlopeEntry constantSlope, DistanceEntry length, DistanceEntry minimumDepth, ILinearEntity3dFactory linearFactory, IPointEntity3dFactory pointFactory, IObjectTracker objectSpace)
            : base(civModel)
        {
            // The factories are kept because every entity this rule generates is created through
            // them, and ConstructTarget at the end of this constructor already needs them.
            m_linearFactory = linearFactory;
            m_pointFactory = pointFactory;
            DTMSlopeTraceComponent tmSlopeTraceComponent = TargetSlopeTraceComponent;
            // The owned target is a fresh component in the given geometric space.
            tmSlopeTraceComponent = new DTMSlopeTraceComponent(geometricSpace);

            // target component
            AddMandatoryOwnedTargetEntity((uint)TargetTags.DTMSlopeTraceComponent, tmSlopeTraceComponent);

            // reference
            AddMandatoryReferenceEntity((uint)ReferenceTags.DTMEntity, dtmEntity);
            // The start point is mandatory because ConstructTarget reads its coordinates without a
            // null check.
            AddMandatoryReferenceEntity((uint)ReferenceTags.StartPoint, startPoint);
            // The near point is optional because only the constant slope routine reads it; with
            // that method and no near point, the dereference throws inside ConstructTarget's try
            // and the placeholder trace is built instead.
            AddNotMandatoryReferenceEntity((uint)ReferenceTags.NearPoint, nearPoint, false);

            // entry
            m_direction = direction;
            // The method is written into the existing option entry, while the direction entry
            // passed in replaces the default one.
            m_method.Value = method;

            // Each input entry goes in under its tag; the typed properties below cast the stored
            // entry back to DistanceEntry or SlopeEntry.
            this.AddEntry((uint)EntryTags.ConstantSlope, constantSlope);
            this.AddEntry((uint)EntryTags.Length, length);
            this.AddEntry((uint)EntryTags.MinimumDepth, minimumDepth);
            // calculated property entries.
            AddCalculatedPropertyEntries();
            // Computes immediately, so a new rule always ends up with either a computed trace or
            // the placeholder.
            ConstructTarget(objectSpace, geometricSpace);
        }

        
        /// <summary>
        /// for test use for display.
        /// </summary>
        public IList<LineString3d> AlternativeSolutions { get { return m_alternativeSolutions; } }
        /// <summary>
        /// Reference properties look the entity up by tag on every call rather than caching it.
        /// </summary>
        public PointEntity3d NearPoint { get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTags.NearPoint); } }
        public DTMEntity ReferenceDTM { get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMEntity); } }
        public PointEntity3d StartPoint { get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTags.StartPoint); } }

        /// <summary>
        /// Minimum depth entry
        /// </summary>
        public DistanceEntry MinimumDepth { get { return (DistanceEntry)GetEntry((uint)EntryTags.MinimumDepth); } }
        public SlopeEntry ConstantSlope { get { return (SlopeEntry)GetEntry((uint)EntryTags.ConstantSlope); } }
        public DistanceEntry Length { get { return (DistanceEntry)GetEntry((uint)EntryTags.Length); } }

        /// <summary>
        /// Trace direction, upwards or downards
        /// </summary>
        public enum SlopeDirection
        {
            Up,
            Down
        }

        /// <summary>
        /// Slop direction option entry option entry
        /// </summary>
        private OptionEntry<SlopeDirection> m_direction = new OptionEntry<SlopeDirection>(SlopeDirection.Down);
        /// <summary>
        /// Direction affects both methods: it picks descent or ascent for maximum slope, and it
        /// sets the sign of the slope for constant slope.
        /// </summary>
        public OptionEntry<SlopeDirection> Direction { get { return m_direction; } set { m_direction = value; } }

        public enum SlopeTraceMethod
        {
            MaximumSlope,
            ConstantSlope
        }

        /// <summary>
        /// Trace method option entry
        /// </summary>
        private OptionEntry<SlopeTraceMethod> m_method = new OptionEntry<SlopeTraceMethod>(SlopeTraceMethod.MaximumSlope);
        /// <summary>
        /// Chooses which routine ConstructTarget runs, how CalculateElevations derives elevations
        /// and which entries CheckIntegrity requires.
        /// </summary>
        public OptionEntry<SlopeTraceMethod> TraceMethod { get { return m_method; } set { m_method = value; } }
        
        /// <summary>
        /// Trace start elevation entry
        /// </summary>
        public DistanceEntry StartElevation { get { return (DistanceEntry)GetEntry((uint)EntryTags.StartElevation); } }

        /// <summary>
        /// Trace end elevation entry
        /// </summary>
        public DistanceEntry EndElevation { get { return (DistanceEntry)GetEntry((uint)EntryTags.EndElevation); } }

        /// <summary>
        /// Trace elevation entry
        /// </summary>
        public DistanceEntry ElevationDifference { get { return (DistanceEntry)GetEntry((uint)EntryTags.ElevationDifference); } }

        // Target
        public DTMSlopeTraceComponent TargetSlopeTraceComponent
        {
            get
            {
                // An object placed in the holder takes precedence; with an empty holder the target
                // is looked up by its tag.
                if (m_targetSlopeTraceComponentHolder.ObjectReference == null)
                {
                    return GetTargetEntity<DTMSlopeTraceComponent>((uint)TargetTags.DTMSlopeTraceComponent);
                }
                else
                {
                    return m_targetSlopeTraceComponentHolder.ObjectReference as DTMSlopeTraceComponent;
                }
            }
        }

        #region Calculated Property Methods

        /// <summary>
        /// Each tag gets its own DistanceEntry starting at 0, so setting one calculated value never
        /// changes the others.
        /// </summary>
        private void AddCalculatedPropertyEntries()
        {
            DistanceEntry distanceEntry = new DistanceEntry(0);
            this.AddEntry((uint)EntryTags.StartElevation, distanceEntry);
            distanceEntry = new DistanceEntry(0);
            this.AddEntry((uint)EntryTags.EndElevation, distanceEntry);
            distanceEntry = new DistanceEntry(0);
            this.AddEntry((uint)EntryTags.ElevationDifference, distanceEntry);
        }

       /// <summary>
       /// Result of the last DrapePoint call; its Z is the fallback elevation when no usable
       /// feature supplies one.
       /// </summary>
       private DTMDrapedPoint m_drappedPoint;
        /// <summary>
        /// Parallel to m_dynamicFeatures: entry i of each list describes the same traced feature.
        /// Both are replaced with new lists before every trace.
        /// </summary>
        private List<DPoint3d[]> m_points = new List<DPoint3d[]>();
        /// <summary>
        /// Filled only by the constant slope routine with every candidate path, and emptied again
        /// when there is just one candidate.
        /// </summary>
        private List<LineString3d> m_alternativeSolutions = new List<LineString3d>();
        private List<DTMDynamicFeatureType> m_dynamicFeatures = new List<DTMDynamicFeatureType>();
        private ILinearEntity3dFactory m_linearFactory;
        private IPointEntity3dFactory m_pointFactory;
        /// <summary>
        /// Starts empty, so TargetSlopeTraceComponent falls back to the tag lookup until a holder
        /// with a reference is assigned.
        /// </summary>
        private IObjectHolder m_targetSlopeTraceComponentHolder = new ObjectHolder();
        /// <summary>
        /// Callback handed to the terrain trace calls for each traced feature. It stores feature
        /// points and type at matching positions in the two lists and skips features with fewer
        /// than two points while still answering true. Once more than 1000 features are stored it
        /// answers false without storing, so the lists hold at most 1001 entries.
        /// </summary>
        private bool traceCallback(DTMDynamicFeatureInfo featureInfo, object arg)
        {
            if (m_dynamicFeatures.Count > 1000)
                return false;
            DPoint3d[] featurePoints = featureInfo.FeaturePoints;

            if (featurePoints == null || featurePoints.Length <= 1)
                return true;

            if (m_method.Value == SlopeTraceMethod.ConstantSlope)
            {
                m_points.Add(featurePoints);
                m_dynamicFeatures.Add(featureInfo.FeatureType);
            }
            else
            {
                m_points.Add(featurePoints);
                m_dynamicFeatures.Add(featureInfo.FeatureType);
            }

            return true;
        }
        /// <summary>
        /// Fills the three calculated entries. For maximum slope, geometry is ignored (the caller
        /// passes null): the start is the first point Z of the first feature that is neither pond
        /// nor sag, and the end is the last point Z of the last such feature. For constant slope,
        /// geometry must be non-null and its end points are used. Example: features A (Z 105 to
        /// 101), pond, B (Z 101 to 98) give start 105, end 98 and difference 7.
        /// </summary>
        private void CalculateElevations(LineString3d geometry)
        {
            if (m_method.Value == SlopeTraceMethod.MaximumSlope)
            {
                // double.MinValue marks a value not yet found; only the first qualifying feature
                // sets start, while every qualifying feature overwrites end.
                double start = double.MinValue;
                double end = double.MinValue;
                for (int i = 0; i < m_points.Count; i++)
                {
                    if (m_dynamicFeatures[i] != DTMDynamicFeatureType.DrainagePond && m_dynamicFeatures[i] != DTMDynamicFeatureType.DrainageSag
                        && start == double.MinValue)
                    {
                        start = m_points[i][0].Z;
                    }

                    if (m_dynamicFeatures[i] != DTMDynamicFeatureType.DrainagePond && m_dynamicFeatures[i] != DTMDynamicFeatureType.DrainageSag)
                    {
                        end = m_points[i][m_points[i].Length - 1].Z;
                    }
                }

                // With no qualifying features, for example only ponds, both ends fall back to the
                // draped start elevation, so the difference is 0.
                if (start == double.MinValue)
                {
                    start = m_drappedPoint.Coordinates.Z;
                }

                if (end == double.MinValue)
                {
                    end = m_drappedPoint.Coordinates.Z;
                }

                // The difference is absolute, so upward and downward traces both report a
                // non-negative value.
                double diff = Math.Abs(start - end);
                StartElevation.Value = start;
                EndElevation.Value = end;
                ElevationDifference.Value = diff;
            }
            else
            {
                StartElevation.Value = geometry.StartPoint.Coordinates.Z;
                EndElevation.Value = geometry.EndPoint.Coordinates.Z;
                double diff = Math.Abs(StartElevation.Value - EndElevation.Value);
                ElevationDifference.Value = diff;
            }
        }

        /// <summary>
        /// Placeholder used when no trace could be produced. It only acts when the target has no
        /// trace lines. It builds a fixed unit segment, marks it UnDefined and adds it to the
        /// rule's existing target.
        /// </summary>
        void ConstructTempTrace(IObjectTracker objectSpace, GeometricSpace geometricSpace)
        {
            DTMSlopeTraceComponent target = TargetSlopeTraceComponent;
            // A null target gets no placeholder, and neither does a target that already holds
            // trace lines.
            if (target != null && target.GetTraceLinearEntity3ds().Count <= 0)
            {
                LineString3d lineString = new LineString3d(new DPoint3d[] { new DPoint3d(0, 0, 0), new DPoint3d(1, 1, 0) });
                string tempTraceName = StringLocalizer.Instance.GetLocalizedString("SlopeTrace");
                // The localized base name is made unique within the target's name set before the
                // line is registered under it.
                tempTraceName = target.LinearEntityNameSet.GetNextAvailableName(tempTraceName, string.Empty);
                LinearEntity3d traceLine = m_linearFactory.CreateLinearEntity3d(lineString);
                // UnDefined state distinguishes this fixed segment from a computed trace.
                traceLine.State = State.UnDefined;
                target.LinearEntityNameSet.Add(tempTraceName, traceLine);
                target.AddTraceLinearEntity3d(traceLine);
                objectSpace.PersistChanges(target);
            }
        }

        /// <summary>
        /// Justify and recompute the entries values.
        /// </summary>
        public void ConstructTarget(IObjectTracker objectSpace, GeometricSpace geometricSpace)
        {
            // Flow: clear the previous outputs, drape the start point, run the method's routine,
            // and fall back to the placeholder when nothing was produced.
            DTMEntity referenceDTM = ReferenceDTM;
            DTMSlopeTraceComponent target = TargetSlopeTraceComponent;
            ThreeDSpace threedSpace = geometricSpace as ThreeDSpace;
            Bentley.RalmeNo.GeometryModel.ContentManagement.SlopeTraceObjectSettings settings = null;
            if (referenceDTM != null && target != null)
            {
                DTM derivedDTM = referenceDTM.DTM;
                DPoint3d point = StartPoint.Coordinates;
                // Earlier low points, ponds and traces are each marked for deletion and persisted
                // before the target's lists are cleared, so a recompute never accumulates old
                // output.
                foreach (PointEntity lowPointEntity in target.GetLowPointEntities())
                {
                    objectSpace.MarkForDeletion(lowPointEntity);
                    objectSpace.PersistChanges(lowPointEntity);
                }
                foreach (LinearEntity3d pond in target.GetPondLinearEntity3ds())
                {
                    objectSpace.MarkForDeletion(pond);
                    objectSpace.PersistChanges(pond); 
                }

                foreach (LinearEntity3d trace in target.GetTraceLinearEntity3ds())
                {
                    objectSpace.MarkForDeletion(trace);
                    objectSpace.PersistChanges(trace);
                }

                target.ClearAllLowPoints();
                target.ClearAllPondLinearEntity3ds();
                target.ClearAllTraceLinearEntity3ds();

                // Any exception thrown by draping or tracing is swallowed, and control continues
                // to the placeholder below.
                try
                {
                    m_drappedPoint = derivedDTM.DrapePoint(point);
                    // A start point outside the terrain or inside a void has no surface to trace
                    // from, so only the placeholder is built.
                    if (m_drappedPoint.Code == DTMDrapedPointCode.External || m_drappedPoint.Code == DTMDrapedPointCode.Void)
                    {
                        ConstructTempTrace(objectSpace, geometricSpace);
                        return;
                    }
                    // Tracing starts from the draped point, with the surface Z, not from the start
                    // point's own Z.
                    point = m_drappedPoint.Coordinates;

                    if (m_method.Value == SlopeTraceMethod.MaximumSlope)
                    {
                        // Each routine returns true once it has stored results; false means the
                        // trace produced no features and control falls through to the placeholder.
                        if (CalculateMaxiumSlopeTarget(objectSpace, target, threedSpace, ref settings,derivedDTM, point))
                            return;
                    }
                    else if (CalculateConstantSlopeTarget(objectSpace, target, ref settings, derivedDTM, point))
                    {
                        return;
                    }
                }
                catch
                {
                }
            }
            // Reached when the DTM or target is missing, the trace found nothing, or an exception
            // was swallowed.
            ConstructTempTrace(objectSpace, geometricSpace);
        }

        /// <summary>
        /// Traces a fixed-slope path of the given length from the draped point and keeps the
        /// candidate closest to the near point as the single trace line; returns false when the
        /// trace yields no features.
        /// </summary>
        private bool CalculateConstantSlopeTarget(IObjectTracker objectSpace, DTMSlopeTraceComponent target, ref SlopeTraceObjectSettings settings, DTM derivedDTM, DPoint3d point)
        {
            DPoint3d nearPoint = NearPoint.Coordinates;
            double slope = ConstantSlope.Value;
            // The sign is forced from Direction: Down makes it positive and Up negative, whatever
            // the sign entered. Example: -0.05 becomes 0.05 for Down and stays -0.05 for Up; 0 is
            // left as is.
            if (slope != 0)
            {
                if (Direction.Value == SlopeDirection.Down)
                {
                    slope = Math.Abs(slope);
                }
                else
                {
                    slope = -Math.Abs(slope);
                }
            }

            // Fresh lists keep features from an earlier trace out of this one's candidates.
            m_points = new List<DPoint3d[]>();
            m_dynamicFeatures = new List<DTMDynamicFeatureType>();
            m_alternativeSolutions = new List<LineString3d>();
            PathTracingCriteria tracingCriteria = new PathTracingCriteria();
            derivedDTM.TracePath(point, slope, Length.Value, tracingCriteria, traceCallback);

            if (m_points.Count > 0)
            {
                LineString3d s = null;
                double delta = double.MaxValue;
                // Candidate distance is measured to the perpendicular projection of the near point
                // when one exists, otherwise in XY to the candidate's first point. The strict
                // comparison keeps the earliest of equal distances. Example: distances 4.2, 1.5
                // and 3.0 select the second candidate.
                foreach (DPoint3d[] pointArray in m_points)
                {
                    LineString3d lineString = new LineString3d(pointArray);
                    m_alternativeSolutions.Add(lineString);
                    LinearPoint linearPoint = lineString.ProjectPointOnPerpendicular(nearPoint);
                    double distance = 0;
                    if (linearPoint != null)
                    {
                        distance = linearPoint.Coordinates.Distance(nearPoint);
                    }
                    else
                    {
                        distance = nearPoint.DistanceXY(pointArray[0]);
                    }
                    if (distance < delta)
                    {
                        delta = distance;
                        s = lineString;
                    }
                }
                // Alternatives are exposed only when there was an actual choice between two or
                // more candidates.
                if (1 == m_alternativeSolutions.Count)
                    m_alternativeSolutions.Clear();

                // Elevations come from the chosen line's end points, not from the draped point.
                CalculateElevations(s);

                LinearEntity3d traceLine = m_linearFactory.CreateLinearEntity3d(s);
                if (traceLine != null)
                {
                    if (traceLine.ObjectSettings != null)
                    {
                        // The settings found here are handed back to ConstructTarget through the
                        // ref parameter.
                        traceLine.ObjectSettings.TryGetApplicationObjectSettings<Bentley.RalmeNo.GeometryModel.ContentManagement.SlopeTraceObjectSettings>(out settings);
                        if (settings != null)
                        {
                            traceLine.SetGeometryAspect(settings.TraceGeometryAspect);
                        }
                    }

                }

                target.AddTraceLinearEntity3d(traceLine);
                objectSpace.PersistChanges(target); 
                return true;
            }
            return false;
        }
        
        /// <summary>
        /// Runs a maximum descent or ascent from the draped point, limited by MinimumDepth. Pond
        /// features become pond entities, the remaining features are chained into trace lines, and
        /// a low point is added at the last traced point; returns false when no features were
        /// traced.
        /// </summary>
        private bool CalculateMaxiumSlopeTarget(IObjectTracker objectSpace, DTMSlopeTraceComponent target,ThreeDSpace threedSpace, ref SlopeTraceObjectSettings settings, DTM derivedDTM, DPoint3d point)
        {
            m_points = new List<DPoint3d[]>();
            m_dynamicFeatures = new List<DTMDynamicFeatureType>();
            if (m_direction.Value == SlopeDirection.Down)
            {
                derivedDTM.TraceMaximumDescent(MinimumDepth.Value, point, traceCallback);
            }
            else
            {
                derivedDTM.TraceMaximumAscent(MinimumDepth.Value, point, traceCallback);
            }

            if (m_points.Count > 0)
            {
                // Elevations are taken from the raw features before any of them are filtered or
                // chained below.
                CalculateElevations(null);
                CurveVector curveVec = new CurveVector();
                // Tracks the last point of the last non-pond, non-degenerate feature; this point
                // becomes the low point.
                DPoint3d point2 = new DPoint3d();
                for (int i = 0; i < m_points.Count; i++)
                {
                    DPoint3d[] pointArray = m_points[i];
                    //use this check to eliminate Singularities
                    if (pointArray.Length == 2 && pointArray[0].EqualsXY(pointArray[1]))
                        continue;

                    // Only ponds are split off here; sag features still join the trace chain even
                    // though CalculateElevations ignores them.
                    if (m_dynamicFeatures[i] == DTMDynamicFeatureType.DrainagePond)
                    {
                        //pond graphics
                        LineString3d pond = new LineString3d(pointArray);
                        LinearEntity3d pondLinearEntity = m_linearFactory.CreateLinearEntity3d(pond);
                        if (pondLinearEntity != null)
                        {
                            if (pondLinearEntity.ObjectSettings != null)
                            {
                                pondLinearEntity.ObjectSettings.TryGetApplicationObjectSettings<Bentley.RalmeNo.GeometryModel.ContentManagement.SlopeTraceObjectSettings>(out settings);
                                if (settings != null)
                                {
                                    pondLinearEntity.SetGeometryAspect(settings.PondGeometryAspect);
                                }
                            }
                        }
                        // Ponds are added to the target as separate entities and do not update
                        // point2.
                        target.AddPondLinearEntity3d(pondLinearEntity);
                        continue;
                    }

                    CurvePrimitive curveLine =
                        CurvePrimitive.CreateLineString(pointArray);
                    curveVec.Add(curveLine);
                    point2 = pointArray[pointArray.Length - 1];
                }
                if (curveVec.Count != 0)
                {
                    //connect to target
                    curveVec = CurveVectorHelper.AssembleChains(curveVec);
                    List<DPoint3d> linestringPoints = new List<DPoint3d>();
                    foreach (CurvePrimitive curve in curveVec)
                    {
                        linestringPoints.Clear();
                        // When a chain is not a plain line string, its child curve vector is
                        // consolidated and its first primitive's points are used; chains with no
                        // child vector are skipped.
                        if (!curve.TryGetLineString(linestringPoints))
                        {
                            // try to handle a ChildCurve   
                            var childCurveVec = curve.GetChildCurveVector();
                            if (childCurveVec == null)
                                continue;

                            childCurveVec.ConsolidateAdjacentPrimitives();
                            childCurveVec.GetPrimitive(0).TryGetLineString(linestringPoints);
                        }

                        // An empty point list produces no entity.
                        if (linestringPoints.Count > 0)
                        {
                            LineString3d lineString = new LineString3d(linestringPoints.ToArray());
                            LinearEntity3d traceLine = m_linearFactory.CreateLinearEntity3d(lineString);
                            if (traceLine != null)
                            {
                                if (traceLine.ObjectSettings != null)
                                {
                                    traceLine.ObjectSettings.TryGetApplicationObjectSettings<Bentley.RalmeNo.GeometryModel.ContentManagement.SlopeTraceObjectSettings>(out settings);
                                    if (settings != null)
                                    {
                                        traceLine.SetGeometryAspect(settings.TraceGeometryAspect);
                                    }
                                }

                            }
                            target.AddTraceLinearEntity3d(traceLine);
                        }
                    }
                }

                // add low point
                if (threedSpace != null)
                {
                    PointEntity3d lowPoint = m_pointFactory.CreatePointEntity3d(point2);
                    lowPoint.GeometryClass = GeometryClass.Normal;
                    if (settings != null)
                    {
                        lowPoint.SetGeometryAspect(settings.LowPointGeometryAspect);
                    }
                    target.AddLowPoint(lowPoint);
                }
                // All added entities are persisted together through the target.
                objectSpace.PersistChanges(target);
                return true;
            }
            return false;
        }
        #endregion Calculated Property Methods

        #region Overridden Methods

        public override EvaluationMode EvaluationMode
        {
            get { return EvaluationMode.Immediate; }
        }

        /// <summary>
        /// Reports one impact, with state Deleted, on the target whenever it resolves, and nothing
        /// otherwise.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            if (TargetSlopeTraceComponent != null)
            {
                yield return new RuleImpactOnTarget(ChangeSetElementState.Deleted, TargetSlopeTraceComponent, false, false);
            }
        }

        /// <summary>
        /// Every change counts as relevant; the actual filtering happens in Evaluate.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            return true;
        }

        /// <summary>
        /// Reevaluates the rule.
        /// </summary>
        /// <param name="objectSpace">The collection of CLR objects on which this rule should operate.</param>
        /// <param name="changeEvents">One or more Saved change events for CLR objects in the specified object space that may impact this rule.</param>
        /// <param name="info"></param>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // Only Deleted changes are examined. The first one naming the referenced DTM or this
            // rule triggers a rebuild and returns Accepted. If none matches, the result is
            // UnsupportedFunction.
            foreach (ObjectChangeInfo change in changeEvents)
            {
                if (change.Action == ChangeSetElementState.Deleted)
                {
                    Object clrObject = change.CLRObject;
                    DTMEntity dtmEntity = clrObject as DTMEntity;
                    DTMSlopeTraceRule dtmSlopeTraceRule = clrObject as DTMSlopeTraceRule;
                    DTMSlopeTraceComponent targetComponent = clrObject as DTMSlopeTraceComponent;
                    if (dtmEntity != null || dtmSlopeTraceRule != null)
                    {
                        bool checkGeometry = false;
                        if (dtmEntity != null)
                        {
                            if (dtmEntity == ReferenceDTM)
                            {
                                checkGeometry = true;
                            }
                        }
                        else
                        {
                            if (dtmSlopeTraceRule == this)
                            {
                                checkGeometry = true;
                            }
                        }
                        if (!checkGeometry)
                        {
                            continue;
                        }
                        else
                        {
                            // The geometric space for the rebuild is taken from the referenced
                            // DTM, so the reference must still resolve at this point.
                            ConstructTarget(objectSpace, ReferenceDTM.GeometricSpace);
                            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
                        }
                    }
                    else if (targetComponent != null && targetComponent == TargetSlopeTraceComponent)
                    {
                        if (targetComponent.GetTraceLinearEntity3ds().Count == 0)
                        {
                            int pondCount = targetComponent.GetPondLinearEntity3ds().Count ;
                        }
                    }
                }
            }
            return new RuleEvaluationReport(RuleProcessingStatus.UnsupportedFunction);
        }

        /// <summary>
        /// Lets callers supply the target object directly; a reference in this holder overrides the
        /// tag lookup in TargetSlopeTraceComponent.
        /// </summary>
        internal IObjectHolder TargetDTMSlopeTraceComponentHolder
        {
            get => m_targetSlopeTraceComponentHolder;
            set => m_targetSlopeTraceComponentHolder = value;
        }

        /// <summary>
        /// check this Rule.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Each missing item is logged separately with the flag true. Maximum slope requires
            // the depth entry, while constant slope requires length, slope and near point.
            if (StartPoint == null)
                report.AddLog(true, this, " : Missing StartPoint.");
            if (ReferenceDTM == null)
                report.AddLog(true, this, " : Missing ReferenceDTM.");
            if (m_method.Value == SlopeTraceMethod.MaximumSlope)
            {
                if (MinimumDepth == null)
                    report.AddLog(true, this, " : Missing Length.");
            }
            else
            {
                if(m_method.Value == SlopeTraceMethod.ConstantSlope)
                {
                    if (Length == null)
                        report.AddLog(true, this, " : Missing Length.");
                    if (ConstantSlope == null)
                        report.AddLog(true, this, " : Missing ConstantSlope.");
                    if (NearPoint == null)
                        report.AddLog(true, this, " : Missing NearPoint.");

                }
            }

            // The calculated entries, the direction and the target are checked whatever the
            // method.
            if (ElevationDifference == null)
                report.AddLog(true, this, " : Missing ElevationDifference.");
            if (EndElevation == null)
                report.AddLog(true, this, " : Missing EndElevation.");
            if (StartElevation == null)
                report.AddLog(true, this, " : Missing StartElevation.");
            if (Direction == null)
                report.AddLog(true, this, " : Missing Direction.");
            if (TargetSlopeTraceComponent == null)
                report.AddLog(true, this, " : Missing TargetSlopeTraceComponent.");
        }
        #endregion Overridden Methods
    }
}
