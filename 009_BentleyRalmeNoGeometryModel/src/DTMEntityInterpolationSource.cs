using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.TMGraphicalFiltersModel;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// This DTMEntityInterpolationSource allows interpolation of any combination of corresponding linear and point features where
    /// the pointfeature is one or more vertices to feature.  For example, "Contour, 5" where there are one or more contour
    /// slevation that represent 5'.  Only works with one-to-one filters, each filter can only return one point attribute value
    /// that is transfored to the another element/attribute filter using an element template.
    /// </summary>
    public class DTMEntityInterpolationSource : DTMEntityGraphicFilterSource
        {
        /// <summary>
        /// Clamp bounds for the contour join tolerance, which is the interpolation tolerance
        /// divided by 100 and then kept in 0.01..1.0.
        /// </summary>
        private const double MAX_JOIN_TOLERANCE = 1.0;
        private const double MIN_JOIN_TOLERANCE = 0.01;
        private bool m_includeSpotLevels;
        private bool m_success;
        private int m_numberOfInterpolatedFeatures;
        private int m_numberOfFailedInterpolatedFeatures;
        /// <summary>
        /// Holders let the point filter or point filter group be kept as an object reference; only
        /// one of the two is expected to be set, and the other resolves to null.
        /// </summary>
        private IObjectHolder m_pointFilterHolder = new ObjectHolder();
        private IObjectHolder m_pointFilterGroupHolder = new ObjectHolder();
        /// <summary>
        /// Largest XY distance a spot point may lie from a contour line and still give that line
        /// its elevation; the comparison is strict, so a point exactly at this distance is not
        /// used.
        /// </summary>
        private double m_tolerance = 0.1;
        /// <summary>
        /// Construct method which only do the basic job
        /// </summary>
        protected DTMEntityInterpolationSource() 
            {
            }

        internal static DTMEntityInterpolationSource Create()
            {
            return new DTMEntityInterpolationSource();
            }

        /// <summary>
        /// The public constructor.
        /// </summary>
        /// <param name="scanner">The graphical file scanner which contain the filter for the source of this DTMEntitySource.</param>
        /// <param name="triangulationParameters">The parameters for the triangulation</param>
        /// <param name="civModel">The parent model.</param>
        /// <param name="targetDTMEntity">The target DTM entity of the source.</param>
        /// <param name="objectSpace">The parent object space.</param>
        /// <param name="callBack">The call back</param>
        public DTMEntityInterpolationSource(GraphicalFilterScanner scanner, DTMEntityByElementsRuleParams triangulationParameters, Model.CivilModel civModel, DTMEntity targetDTMEntity, Objects.IObjectSpace objectSpace, ProgressController callBack) :
            base(scanner, triangulationParameters, civModel, targetDTMEntity, objectSpace, callBack)
            {
            InternalDTMEntityInterpolationSource(scanner);
            }

        /// <summary>
        /// Same as above except use a different interface
        /// </summary>
        /// <param name="scanner"></param>
        /// <param name="triangulationParameters"></param>
        /// <param name="civModel"></param>
        /// <param name="factory"></param>
        /// <param name="objectSpace"></param>
        /// <param name="callBack"></param>
        public DTMEntityInterpolationSource(GraphicalFilterScanner scanner, DTMEntityByElementsRuleParams triangulationParameters, Model.CivilModel civModel, IDTMEntityFactory factory, Objects.IObjectSpace objectSpace, ProgressController callBack) :
            base(scanner, triangulationParameters, civModel, factory, objectSpace, callBack)
            {
            InternalDTMEntityInterpolationSource(scanner);
            }

        /// <summary>
        /// Shared by both public constructors so the point filter, point filter group and tolerance
        /// are always taken from the scanner in the same way.
        /// </summary>
        private void InternalDTMEntityInterpolationSource(GraphicalFilterScanner scanner)
            {
            m_pointFilterHolder.ObjectReference = scanner.PointFilter;
            m_pointFilterGroupHolder.ObjectReference = scanner.PointFilterGroup;
            m_tolerance = scanner.InterpolationTolerance;
            }

        internal IObjectHolder PointFilterHolder
            {
            get { return m_pointFilterHolder; }
            set { m_pointFilterHolder = value; }
            }

        internal IObjectHolder PointFilterGroupHolder
            {
            get { return m_pointFilterGroupHolder; }
            set { m_pointFilterGroupHolder = value; }
            }

        /// <summary>
        /// The point filter that defines the feature to be interpolated
        /// </summary>
        public DTMFilter PointFilter
            {
            get { return m_pointFilterHolder.ObjectReference as DTMFilter; }
            }

        /// <summary>
        /// The point filter group that defines the features to be interpolated
        /// </summary>
        public DTMFilterGroup PointFilterGroup
            {
            get { return m_pointFilterGroupHolder.ObjectReference as DTMFilterGroup; }
            }

        /// <summary>
        /// The tolerance for how close the point information must be to an associated linear feature
        /// </summary>
        public double
            InterpolationTolerance
            {
            get { return m_tolerance; }
            set { m_tolerance = value; }
            }

        /// <summary>
        /// A value if true indicates that feature elements that have only one vertex (spot levels) will be included as DTM point features. If false those elements will be ignored.
        /// </summary>
        public bool
        IncludeSpotLevels
            {
            get { return m_includeSpotLevels; }
            set { m_includeSpotLevels = value; }
            }

        /// <summary>
        /// The source name
        /// </summary>
        public override string SourceName
            {
            get
                {
                String s = "Interpolation Source: ";

                // When PointFilter is null this falls back to PointFilterGroup without a null
                // check, so at least one of the two must be set before the name is read.
                if (PointFilter != null)
                    s += PointFilter.Name + " PointFilter, ";
                else
                    s += PointFilterGroup.Name + " PointFilterGroup, ";

                // The same rule holds for Filter and FilterGroup: one of them must be non-null, or
                // building the name throws.
                if (Filter != null)
                    s = s + Filter.Name + " Filter";
                else
                    s += FilterGroup.Name + " GroupFilter";

                return s;
                }
            }

        /// <summary>
        /// The range tag for the features used in triangulation, interpolation only uses DTMFeaturesFromInterpolation
        /// </summary>
        public override DTMFeatureUserTagRange UserTagRange
            {
            get
                {
                return DTMFeatureUserTagRange.DTMFeaturesFromInterpolation;
                }
            }


        /// <summary>
        /// Update the DTMEntity associated with this source, used for making an modification (or initialization) to the DTMEntity/
        /// </summary>
        /// <param name="scanner"></param>
        /// <param name="objectSpace"></param>
        /// <returns></returns>
        public override bool UpdateTarget(GraphicalFilterScanner scanner, IObjectSpace objectSpace)
            {
            // Counters and the success flag are reset on every run, because LinearFeatureCallback
            // only adds to them and LastRunSuccess reports the latest run.
            m_success = false;
            m_numberOfInterpolatedFeatures = 0;
            m_numberOfFailedInterpolatedFeatures = 0;

            // Nothing can be done without a target and at least one point filter and one linear
            // filter, so the method returns false before touching the target or its status
            // messages.
            if (TargetDTMEntity == null || ((PointFilter == null && PointFilterGroup == null) || (Filter == null && FilterGroup == null)))
                return false;

            try
                {
                GeometryModel.GeometricSpace geometricSpace = null;

                if (objectSpace != null)
                    {
                    GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace);
                    
                    if (geometricModel.CreateThreeDSpaceIfNotExist())
                        objectSpace.PersistChanges(geometricModel);

                    geometricSpace = geometricModel.ThreeDSpace;
                    }

                // The range is captured before the old source features are removed, so a fallback
                // border can still be drawn around the former extent if nothing is produced.
                DRange3d range = TargetDTMEntity.DTM.Range3d;

                // Dump all features from previous source that were associated with this source.
                TargetDTMEntity.RemoveSourceFeatures(this);

                DTM resultDtm = TargetDTMEntity.DTM;

                //Recalculate the potential errors
                RemoveObjectStatus(900u, objectSpace);
                // Tags 900, 1000 and 1100 are cleared so that stale messages from a previous run
                // do not remain; tag 800, which is also written below, is not cleared here.
                RemoveObjectStatus(1000u, objectSpace);
                RemoveObjectStatus(1100u, objectSpace);

                // Linear elements are scanned into a separate DTM so they can be joined and
                // interpolated before anything reaches the target.
                DTM nativeDTM = new DTM(); // We merge the resulting DTM every time because a FeatureDefID can have different feature types THIS USES a LOT OF MEMORY!!!!

                if (Filter != null)
                    scanner.Filter = Filter;
                else if (FilterGroup != null)
                    scanner.FilterGroup = FilterGroup;

                int numElemsScanned = scanner.ScanDGN(nativeDTM, UserTag, true, true, null, objectSpace, geometricSpace);

                // Join the contour features here with the TM sreams join tolerance.
                double joinTolerance = m_tolerance / 100.0;
                if (joinTolerance > DTMEntityInterpolationSource.MAX_JOIN_TOLERANCE)
                    joinTolerance = DTMEntityInterpolationSource.MAX_JOIN_TOLERANCE;
                else if (joinTolerance < DTMEntityInterpolationSource.MIN_JOIN_TOLERANCE)
                    joinTolerance = DTMEntityInterpolationSource.MIN_JOIN_TOLERANCE;

                // Joining runs only when some linear elements were scanned; an empty DTM has
                // nothing to join.
                if (numElemsScanned > 0)
                    {
                    // Only do this for the TM stream. The contour point interpolation requires explosion of the join vertices into newly created linear features.
                    nativeDTM.JoinFeatures(DTMFeatureType.ContourLine, joinTolerance);
                    }

                DTM filterDTM = new DTM(); 

                if (PointFilter != null)
                    scanner.PointFilter = PointFilter;
                else if (PointFilterGroup != null)
                    scanner.PointFilterGroup = PointFilterGroup;

                // When m_includeSpotLevels is false, single-vertex spot elements are not scanned
                // in as points.
                int numPointElemsScanned = scanner.ScanDGNForPoints(filterDTM, UserTag, m_includeSpotLevels, objectSpace); // All point features scanned in: include spot elevations
                DTM interpolatedDTM = new DTM();
                               

                if (numPointElemsScanned > 0)
                    {
                    // First interpolate the spot elevations into the DTM so should branch down even if a problem and include the spot elevations...
                    List<DPoint3d> pointArray = new List<DPoint3d>();
                    PointFeaturesBrowsingCriteria criteria = new PointFeaturesBrowsingCriteria();
                    // Collects the first vertex of each point feature into pointArray.
                    // LinearFeatureCallback then uses this list and removes points from it as they
                    // are matched.
                    filterDTM.BrowsePointFeatures(criteria, PointFeatureCallback, pointArray);


                    if (numElemsScanned > 0)
                        {
                        scanner.GetRequiredFeatureTypes();

                        // New features go into a separate DTM because nativeDTM is being
                        // enumerated, and adding to it during the loop would not be safe.
                        DTM addedNewLinearFeatures = new DTM(); // A temporary holding structure to add "new" features to since it is not safe to add to nativeDTM while enumerating over it.

                        ArrayList paramList = new ArrayList(2);
                        paramList.Add(pointArray);
                        paramList.Add(addedNewLinearFeatures);

                        // Each feature takes the elevation of the nearest unused spot point within
                        // the tolerance. Because a matched point is removed, later features cannot
                        // reuse it, so the result depends on enumeration order.
                        using (DTMFeatureEnumerator enumerator = new DTMFeatureEnumerator(nativeDTM))
                            {     
                            foreach (DTMFeatureInfo featureInfo in enumerator)
                                {
                                LinearFeatureCallback(featureInfo,  paramList);
                                }
                            }

                        // The new features are appended only when at least one line was
                        // interpolated; otherwise addedNewLinearFeatures is empty.
                        if (m_numberOfInterpolatedFeatures > 0)
                            {
                            interpolatedDTM.Append(addedNewLinearFeatures);
                            }

                        addedNewLinearFeatures.Dispose();
                        }

                    // Only points left in pointArray, meaning those not used by any contour line,
                    // are added as spot features.
                    if (m_includeSpotLevels)
                        {
                        // now I am adding all spot level interpolated in the same time
                        interpolatedDTM.AddPointFeature(pointArray, UserTag);
                        }            

                    // The run counts as a success only if something was actually added to the
                    // target: spot points, interpolated lines, or both.
                    if (m_includeSpotLevels || m_numberOfInterpolatedFeatures > 0)
                        {
                        resultDtm.Append(interpolatedDTM);
                        m_success = true;
                        }
                    }

                nativeDTM.Dispose();
                filterDTM.Dispose();
                interpolatedDTM.Dispose();

                // On failure the target is still left in a usable state: an empty DTM gets a
                // boundary breakline and is marked Invalid, and a non-empty one is retriangulated
                // and marked Valid.
                if (!m_success)
                    {
                    // Example: if the old range ran from (0,0) to (10,5), the border is a closed
                    // five-point loop (0,0),(0,5),(10,5),(10,0),(0,0); its Z values come from the
                    // two-argument DPoint3d constructor.
                    if ((TargetDTMEntity.DTM.VerticesCount == 0))
                        {
                        // There must be some... if not add a border...
                        DPoint3d[] points = new DPoint3d[] {new DPoint3d(range.Low.X, range.Low.Y), new DPoint3d(range.Low.X, range.High.Y), 
                        new DPoint3d(range.High.X, range.High.Y), new DPoint3d(range.High.X, range.Low.Y),  new DPoint3d(range.Low.X, range.Low.Y)};
                        TargetDTMEntity.DTM.AddLinearFeature(points, DTMFeatureType.Breakline, UserTag);
                        TargetDTMEntity.State = State.Invalid;
                        }
                    else
                        {
                        // seems need to keep the previous triangle at first then triangulate, if not, BCDDTMCreateEx.DTMCreateWithBrowsing
                        // will build a number of triangles inside its call, it contains mutiple CreateDTMWithFeatureTables...
                        // it seems fall are SLOW.
                        TriangulateDTM(resultDtm);
                        TargetDTMEntity.AssignDTM(resultDtm);
                        TargetDTMEntity.State = State.Valid;
                        }

                    // Add a suitable warning message here.

                    if (numPointElemsScanned == 0)
                        {
                        AddObjectStatusMessage("DTMInterpolation", (Model.ObjectStatusCategory.ObjectStatusCategoryType)1, 900u, "DTMEntityInterpolationSource", StringLocalizer.Instance.GetLocalizedString("NoPointElementsFound"), StringLocalizer.Instance.GetLocalizedString("NoPointElementsFoundDescr"));
                        }
                    else if (numElemsScanned == 0)
                        {
                        AddObjectStatusMessage("DTMInterpolation", (Model.ObjectStatusCategory.ObjectStatusCategoryType)1, 800u, "DTMEntityInterpolationSource", StringLocalizer.Instance.GetLocalizedString("NoElementsFound"), StringLocalizer.Instance.GetLocalizedString("NoElementsFoundDescr"));
                        }
                    else if (numElemsScanned > 0 && m_numberOfInterpolatedFeatures == 0)
                        {
                        AddObjectStatusMessage("DTMInterpolation", (Model.ObjectStatusCategory.ObjectStatusCategoryType)1, 1100u, "DTMEntityInterpolationSource", StringLocalizer.Instance.GetLocalizedString("NoFeaturesWereInterpolated"), StringLocalizer.Instance.GetLocalizedString("NoFeaturesWereInterpolatedDescr"));
                        }
                    }
                else
                    {
                    // seems need to keep the previous triangle at first then triangulate, if not, 
                    // BCDDTMCreateEx.DTMCreateWithBrowsing
                    // will build a number of triangles inside its call, it contains mutiple CreateDTMWithFeatureTables...
                    // its fall are SLOW.
                    TriangulateDTM(resultDtm);
                    TargetDTMEntity.AssignDTM(resultDtm);
                    CheckDTM(geometricSpace, objectSpace);
                    TargetDTMEntity.State = State.Valid;
                    }

                if (objectSpace != null) //CheckDTM may attach objectSpace so check again here.
                    objectSpace.PersistChanges(TargetDTMEntity);
                }
            catch (Exception)
                {
                // Any exception becomes a status message under tag 1100 and a false return; the
                // target may be left partly updated.
                AddObjectStatusMessage("DTMInterpolation", (Model.ObjectStatusCategory.ObjectStatusCategoryType)1, 1100u, "DTMEntityInterpolationSource",
                    StringLocalizer.Instance.GetLocalizedString("InterpolationFailed"), StringLocalizer.Instance.GetLocalizedString("InterpolationFailedDescr"));
                return false;
                }

            return true;
            }

        private bool PointFeatureCallback(DTMFeatureInfo dtmFeatureInfo, object oArg)
            {
            List<DPoint3d> pointList = oArg as List<DPoint3d>;
            // Point features are single-vertex, so only Points[0] is taken.
            pointList.Add(dtmFeatureInfo.Points[0]);
            return true;
            }

        private bool LinearFeatureCallback(DTMFeatureInfo featureInfo, object oArg)
            {
            ArrayList parameterList = (ArrayList)oArg;

            List<DPoint3d> pointList = (List<DPoint3d>)parameterList[0];
            DTM addedFeaturesDtm = (DTM)parameterList[1];

            DPoint3d[] points = featureInfo.Points;
            DRange3d range = DRange3d.FromArray(points);
            // Expand the range by the tolerance in the XY Plane.
            range.Low = new DPoint3d(range.Low.X - m_tolerance, range.Low.Y - m_tolerance, range.Low.Z);
            range.High = new DPoint3d(range.High.X + m_tolerance, range.High.Y + m_tolerance, range.High.Z);

            int index = -1;
            double distanceSquared = 0.0;
            double filterPointZ = 0.0;

            List<SegmentPart> segments = null;

            double toleranceSquared = m_tolerance * m_tolerance;

            // The loop runs from the end so that the index stays valid for the later
            // RemoveAt(index) on pointList.
            for (int arrayIndex = pointList.Count - 1; arrayIndex >= 0; arrayIndex--)
                {
                DPoint3d pt = pointList[arrayIndex];

                if (range.ContainsXY(pt)) // Check here that the point can even be close to the curve.
                    {
                    // Now check if the point contour point located closely enough to the DTM line.
                    // Since creation of features involves IO and other significant overhead, only create the filter features,
                    // that are close enough.
                    if (segments == null)
                        {
                        // A single-vertex feature gives an empty segment list, so no point can
                        // match and the feature counts as failed.
                        segments = new List<SegmentPart>(points.Length - 1);
                        for (int i = 1; i < points.Length; i++)
                            {
                            segments.Add(new SegmentPart(ref points[i - 1], ref points[i], m_tolerance));                            
                            }
                        }
                    foreach (SegmentPart part in segments)
                        {
                        if (part.Range.ContainsXY(pt)) // Check if the point can be close to any of the features' segemnts.
                            {
                            DPoint3d pointOnCurve;
                            double fraction;
                            part.Segment.ClosestFractionAndPointXY(pt, true, out fraction, out pointOnCurve);

                            double distanceSqr = pt.DistanceSquaredXY(pointOnCurve);

                            if (distanceSqr < toleranceSquared)
                                {
                                // Keeps the closest candidate seen so far across all segments and
                                // points; on an exact tie the earlier find, which has the higher
                                // list index, is kept.
                                if (index == -1 || distanceSquared > distanceSqr)
                                    {
                                    distanceSquared = distanceSqr;
                                    filterPointZ = pt.Z;
                                    index = arrayIndex;

                                    if (distanceSqr == 0.0)
                                        {
                                        // Setting arrayIndex to -1 also ends the outer loop once
                                        // the break leaves the segment loop, because an exact hit
                                        // cannot be improved on.
                                        arrayIndex = -1;
                                        break; // Exit the loop since it cannot be worse than this anyway.
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

            if (index != -1)  // A contour point indeed is found. Assign the Z value to the DTM segment...
                {               
                // Every vertex is flattened to the matched point's Z. This writes into
                // featureInfo.Points, and the modified array is what gets added.
                for (int i = 0; i < points.Length; i++)
                    points[i].Z = filterPointZ;

                addedFeaturesDtm.AddLinearFeature(points, featureInfo.DtmFeatureType, UserTag);

                // The matched point is removed so one spot point sets the elevation of at most one
                // line, and so it is not added again as a spot level.
                pointList.RemoveAt(index);

                m_numberOfInterpolatedFeatures++;
                }
            else
                m_numberOfFailedInterpolatedFeatures++;

            return true;
            }

        /// <summary>
        /// Was the last call to UpdateTarget successful?
        /// </summary>
        public bool LastRunSuccess
            {
            get { return m_success; }
            }

        /// <summary>
        /// Holds one polyline segment and its XY-widened bounding range, so a point can be rejected
        /// cheaply before the closest-point calculation.
        /// </summary>
        private class SegmentPart
            {
            private DSegment3d m_segment;
            public DRange3d m_range;

            /// <summary>
            /// The segement from one succesive vertex to another, rather than precreate segments, it keeps rather than extra objects making in moot.
            /// </summary>
            public DSegment3d Segment
                {
                get { return m_segment; }
                }

            /// <summary>
            /// The bounding 3D range of the this part of the polyline.
            /// </summary>
            public DRange3d Range
                {
                get { return m_range; }
                }

            public SegmentPart(ref DPoint3d pt1, ref DPoint3d pt2, double tol)
                {
                m_segment = new DSegment3d(pt1, pt2);
                m_range = DRange3d.FromPoints(pt1, pt2);
                // Widening is in XY only, matching the feature-level range, so the ContainsXY
                // tests agree.
                m_range.Low = new DPoint3d(m_range.Low.X - tol, m_range.Low.Y - tol, m_range.Low.Z);
                m_range.High = new DPoint3d(m_range.High.X + tol, m_range.High.Y + tol, m_range.High.Z);
                }
            }
        }
    }
