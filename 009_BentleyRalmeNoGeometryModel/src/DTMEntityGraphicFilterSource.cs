using System;
using System.Collections.Generic;

using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TMGraphicalFiltersModel;

using Bentley.GeometryNET;
using Bentley.TerrainModelNET;


namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// Defines DTM entity created from DGN elements cleanly organized via graphic filters or filter groups.
	/// </summary>
	public class DTMEntityGraphicFilterSource : DTMEntitySource
	{
		private int m_numberOfElementsFound;

		internal DTMEntityGraphicFilterSource()
		{
		}
        internal static DTMEntityGraphicFilterSource Create()
		{
			return new DTMEntityGraphicFilterSource();
		}
        internal DTMEntityGraphicFilterSource
				(GraphicalFilterScanner            scanner,
                 DTMEntityByElementsRuleParams     triangulationSettings,
				 Model.CivilModel                  civModel,
				 DTMEntity                         targetDTMEntity,
				 IObjectSpace                      objectSpace,
				 ProgressController                progressController)
			: base(civModel, targetDTMEntity, progressController)
		{
            InternalDTMEntityByGraphicFilterSource(scanner, triangulationSettings, objectSpace);
        }
        internal DTMEntityGraphicFilterSource
				(GraphicalFilterScanner            scanner,
                 DTMEntityByElementsRuleParams     triangulationSettings,
				 Model.CivilModel                  civModel,
				 IDTMEntityFactory                 factory,
				 IObjectSpace                      objectSpace,
				 ProgressController                progressController)
            :base(civModel, factory, progressController)
        {
            InternalDTMEntityByGraphicFilterSource(scanner, triangulationSettings, objectSpace);
        }
        internal DTMEntityGraphicFilterSource
				(GraphicalFilterScanner            scanner,
                 DTMEntityByElementsRuleParams     triangulationSettings,
				 Model.CivilModel                  civModel,
				 DTMEntityByElementsRule           rule,
				 IObjectSpace                      objectSpace,
				 ProgressController                progressController)
			: base(civModel, progressController)
		{
			// The rule must be set before SetTargetDTMEntitity and the import, because
			// UpdateTarget reads Rule to decide whether to rebuild the surface or leave
			// triangulation to the rule.
			m_ruleHolder.ObjectReference = rule;
			SetTargetDTMEntitity(rule.TargetDTMEntity, true);

            InternalDTMEntityByGraphicFilterSource(scanner, triangulationSettings, objectSpace);
        }
        private void InternalDTMEntityByGraphicFilterSource
            (GraphicalFilterScanner            scanner, 
             DTMEntityByElementsRuleParams     triangulationSettings,
			 IObjectSpace                      objectSpace)

        {
            // A scanner carries either a filter or a filter group, never both, because each setter
            // clears the other; only the one in use is stored.
            if (scanner.ByFilter)
            {
                m_filterObjectHolder.ObjectReference = scanner.Filter;
            }
            else
            {
                m_filterGroupObjectHolder.ObjectReference = scanner.FilterGroup;
            }

           // The four triangulation settings are read through .Value, so each must already hold a
           // value before this source is built.
           SetTriangulationParameters(triangulationSettings.PointTolerance.Value, triangulationSettings.LineTolance.Value,  triangulationSettings.EdgeTrimmingOption.Value, triangulationSettings.MaxSide.Value);
           // Runs the first import right away, so a newly built source already holds the scanned
           // features.
           UpdateTarget(scanner, objectSpace);
        }
        public override void Delete
            (IObjectSpace objectSpace)
        {
            // Nothing is done unless there is a target and at least one of filter or filter group.
            if (TargetDTMEntity == null || (Filter == null && FilterGroup == null))
                return;

            if (Rule != null)
            {
                Rule.RemoveBySourceUserTag(this.UserTag, objectSpace);
                // save the changes in the rule so that refreshes of the DTM will not cause the elements to get re-included
                if (objectSpace != null)
                    objectSpace.PersistChanges(Rule);
            }

            // for graphic filters and filter groups, we do not retain any settings such as 
            // element numbers that were found by the filter members before, so the imported
            // features are removed by this source's user tag and the DTM retriangulated
            DTMEntity targetDTMEntity = TargetDTMEntity;
            // The source is detached before retriangulating, so the rebuilt surface comes only
            // from the sources that remain.
            targetDTMEntity.RemoveSource(this);

            // rebuild the DTM from the sources
            DTM dtm = targetDTMEntity.DTM;
            dtm.DeleteFeaturesByUserTag(this.UserTag);
            // AssignDTM is given the triangulated surface, so triangulation has to finish first.
            TriangulateDTM(dtm); // must do triangulation 
            targetDTMEntity.AssignDTM(dtm);

            // clear old state
            targetDTMEntity.Touch();

            if (objectSpace != null)
            {
                // save the managed object instances that were changed
                objectSpace.PersistChanges(targetDTMEntity);
                // Delete closes the caller's current transaction, so callers must not keep using
                // it afterwards.
                objectSpace.CloseCurrentTransaction();
            }
        }
        public override bool UpdateTarget
            (IObjectSpace objectSpace)
        {
            // This source cannot rescan without a scanner, so the overload that takes one must be
            // used instead.
            throw new Exception("UpdateTarget(GraphicalScanner, IObjectTracker) must be called");
        }
        public virtual bool UpdateTarget
            (GraphicalFilterScanner scanner,
             IObjectSpace           objectSpace)
        {
            // Returns false, leaving the surface unchanged, when there is no target or no filter
            // or filter group.
            if (TargetDTMEntity == null || (Filter == null && FilterGroup == null))
                return false;

            GeometricSpace        geoSpace         = null;
            GeometricModel        geoModel         = null;
            if (objectSpace != null)
            {
                // The geometric space is only needed to place error markers; without an object
                // space it stays null and CheckDTM records errors with no location.
                geoModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace);
                if (geoModel.CreateThreeDSpaceIfNotExist())
                {
                    objectSpace.PersistChanges(geoModel);
                }
                geoSpace = geoModel.ThreeDSpace;
            }


            DTMEntityByElementsRule   rule             = Rule;
            // clear any status associated with the target dtm entity and this source
            if (rule != null)
                rule.RemoveBySourceUserTag(this.UserTag, objectSpace);

            DTM                       dtm              = TargetDTMEntity.DTM;
            // The extents are taken before the surface may be replaced, so that an empty result
            // can still get a boundary breakline.
            DRange3d                  entityExtents    = dtm.Range3d;  // need this later
            // With other sources present, only this source's features, found by its user tag, are
            // removed so the others are kept; a sole source starts over from a new DTM that uses
            // this source's settings.
            if (TargetDTMEntity.GetAllDTMEntitySources(objectSpace).Count > 1)
                dtm.DeleteFeaturesByUserTag(this.UserTag);
            else
            {
                dtm = new DTM();
                dtm.SetTriangulationParameters(this.PointTolerance, LineTolerance, EdgeOption.Value, MaxSideLength);
            }

            // Status 800 is the "no elements found" status; clearing it first keeps it from
            // staying after a scan that finds elements.
            RemoveObjectStatus(800, objectSpace);

            // pass the user tag set explicitly in the entity source so that imported features
			// have the appropriate tag
			if (Filter != null)
                scanner.Filter = Filter;
            else if (FilterGroup != null)
                scanner.FilterGroup = FilterGroup;

            // on import, set a feature userTag only if it is not associated with a DTM entity rule
            m_numberOfElementsFound = scanner.ScanDGN(dtm, UserTag, false, rule == null, rule, objectSpace, geoSpace);

            // Restore progress bar message
            if (scanner.ProgressController != null)
            {
                scanner.ProgressController.SetProgressStatus(StringLocalizer.Instance.GetLocalizedString("TriangulatingAndSavingTerrainModel"));
            }

            DTMEntitySourceErrorAdapter  sourceErrorAdapter = new DTMEntitySourceErrorAdapter(this);
            // With a rule the surface is not rebuilt here; the rule is made to retriangulate when
            // the changes are saved further down.
            bool rebuildTargetDTM = (rule == null);
            if (rebuildTargetDTM)
            {
                // Create new DTM from the features found in the file
                if (m_numberOfElementsFound > 0)
                {
                    TriangulateDTM(dtm);
                    TargetDTMEntity.AssignDTM(dtm);
                    CheckDTM(geoSpace, objectSpace);

					// With multiple sources, there must be a auto-update (rule) source to
					// set the state to valid. If none then TargetDTMEntity.State will be
					// 'Invalid', but have points.
					TargetDTMEntity.State = State.Valid;
                }
                else if (TargetDTMEntity.DTM.VerticesCount == 0)
                {
					DPoint3d[] points = new DPoint3d[5];
					points[0] = new DPoint3d (entityExtents.Low.X, entityExtents.Low.Y);
					points[1] = new DPoint3d (entityExtents.Low.X, entityExtents.High.Y);
					points[2] = new DPoint3d (entityExtents.High.X, entityExtents.High.Y);
					points[3] = new DPoint3d (entityExtents.High.X, entityExtents.Low.Y);
					points[4] = new DPoint3d (entityExtents.Low.X, entityExtents.Low.Y);

					TargetDTMEntity.DTM.AddLinearFeature (points, DTMFeatureType.Breakline, UserTag);

					TargetDTMEntity.State = State.Invalid;
				}
                else
                {
                    TriangulateDTM(dtm);
                    TargetDTMEntity.AssignDTM(dtm);
					// With multiple sources, we do need this next line (to set the state to valid)
					TargetDTMEntity.State = State.Valid; 
				}
            }

            // Add error for no elements found
            if (m_numberOfElementsFound == 0) //--includes no new elements if this is a Rule
            {
                sourceErrorAdapter.AddObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error,
                        800,
                        TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("NoElementsFound"),
                        StringLocalizer.Instance.GetLocalizedString("NoElementsFoundDescr"));
            }

			// save the Design Objects if instances of managed classes were used instead of procedural calls
			if (objectSpace != null)
			{
                // With a rule, only the rule is saved, after it has been marked to force
                // triangulation; without one the target entity, rebuilt above, is saved.
                if (rebuildTargetDTM == false && rule != null)
                {
                    rule.ForceTriangulation();
                    objectSpace.PersistChanges(rule);
                }
                else
                    objectSpace.PersistChanges(TargetDTMEntity);
			}
			return true;
		}

        public int NumberOfElementsFound { get { return m_numberOfElementsFound; }}
        public override DTMFeatureUserTagRange UserTagRange { get { return DTMFeatureUserTagRange.DTMFeaturesFromGraphics; } }
        public override string IconName
        {
            get
            {
                // A source without a filter also shows the filter-group icon.
                if (Filter != null)
                    return "Civil_DTM_Criteria";
                else
                    return "Civil_DTM_CriteriaSet";
            }
        }
        /// <summary>
		/// Gets or sets the filter object holder.
		/// </summary>
		internal IObjectHolder FilterHolder
		{
			get { return m_filterObjectHolder; }
			set { m_filterObjectHolder = value; }
		}
        /// <summary>
		/// Gets or sets the filter group object holder.
		/// </summary>
		internal IObjectHolder FilterGroupHolder
		{
			get { return m_filterGroupObjectHolder; }
			set { m_filterGroupObjectHolder = value; }
		}
        /// <summary>
		/// The graphical filter used to create this source.
		/// </summary>
		public DTMFilter Filter
		{
			get { return m_filterObjectHolder.ObjectReference as DTMFilter; }
		}
		/// <summary>
		/// The graphical filter group used to create this source.
		/// </summary>
		public DTMFilterGroup FilterGroup
		{
			get { return m_filterGroupObjectHolder.ObjectReference as DTMFilterGroup; }
		}

        private IObjectHolder m_filterObjectHolder = new ObjectHolder();
		private IObjectHolder m_filterGroupObjectHolder = new ObjectHolder();

        /// <summary>
		/// Gets or sets the rule object holder.
		/// </summary>
		internal IObjectHolder RuleHolder
		{
			get { return m_ruleHolder; }
			set { m_ruleHolder = value; }
		}
		/// <summary>
		/// The DTM entity's auto update rule (may be null).
		/// </summary>
		internal DTMEntityByElementsRule Rule
		{
			get { return m_ruleHolder.ObjectReference as DTMEntityByElementsRule; }
		}


        private IObjectHolder m_ruleHolder = new ObjectHolder();

        public override bool AllowManualEdit
        {
            get { return true; }
        }
        public override string SourceName
        {
            get
            {
                // Returns an empty string when neither a filter nor a filter group is set.
                string sourceName = String.Empty;
                if (Filter != null)
                    sourceName = "GraphicFilter: " + Filter.Name;
                else if (FilterGroup != null)
                    sourceName = "GraphicFilterGroup: " + FilterGroup.Name;
                return sourceName;
            }
        }

        /// <summary>
        /// Defines the abstract scanner class that imports the DGN elements found by a graphic filter or filter group into a DTM.
        /// </summary>
        public abstract class GraphicalFilterScanner
        {
            private DTMFilter m_filter;
            private DTMFilterGroup m_filterGroup;
            private DTMFilter m_pointFilter;
            private DTMFilterGroup m_pointFilterGroup;
            // Progress controller for showing progress
            private ProgressController m_progressController;
            /// <summary>
            /// The default interpolation tolerance is 0.1 and the default cap on features is 10000.
            /// </summary>
            private double m_interpolationTolerance = 0.1;
            private int m_maxFeatures = 10000;

            public abstract int ScanDGN(DTM targetDTM, long userTag, bool include2D, bool overrideLinking, DTMEntityByElementsRule rule, IObjectSpace objectSpace, GeometricSpace geoSpace);
            public abstract int ScanDGNForPoints(DTM pointFeaturedDTM, long userTag, bool includeSpotLevels, IObjectSpace objectSpace);

            /// <summary>
            /// Initializes a new instance of the GraphicalFilterScanner class.
            /// </summary>
            protected GraphicalFilterScanner()
            {
            }
            public void SetProgressController(ProgressController controller)
            {
                m_progressController = controller;
            }
            public ProgressController ProgressController { get { return m_progressController; } }
            public int MaxFeatures
            {
                get { return m_maxFeatures; }
            }
            public void SetMaxFeatures(int newValue)
            {
                m_maxFeatures = newValue;
            }
            /// <summary>
            /// True if the graphical filter is used as a filter, else it is an empty filter group.
            /// </summary>
            public bool ByFilter { get { return m_filter != null; } }
            /// <summary>
            /// True if the graphical filter group is used as a filter group, else it a filter.
            /// </summary>
            public bool ByFilterGroup { get { return m_filterGroup != null; } }
            public DTMFilter Filter
            {
                get { return m_filter; }
                // Setting a non-null filter clears the filter group; setting null leaves the group
                // as it is.
                set
                {
                    m_filter = value;
                    if (m_filter != null)
                        m_filterGroup = null;
                }
            }
            public DTMFilterGroup FilterGroup
            {
                get { return m_filterGroup; }
                set
                {
                    m_filterGroup = value;
                    if (m_filterGroup != null)
                        m_filter = null;
                }
            }
            /// <summary>
            /// Filter used to limit point features.  Not valid when extracting features.
            /// </summary>
            public DTMFilter PointFilter
            {
                get { return m_pointFilter; }
                // The point filter and point filter group clear each other in the same way as
                // Filter and FilterGroup.
                set
                {
                    m_pointFilter = value;
                    if (m_pointFilter != null)
                        m_pointFilterGroup = null;
                }
            }
            /// <summary>
            /// Filter group used to limit point features.  Not valid when extracting features.
            /// </summary>
            public DTMFilterGroup PointFilterGroup
            {
                get { return m_pointFilterGroup; }
                set
                {
                    m_pointFilterGroup = value;
                    if (m_pointFilterGroup != null)
                        m_pointFilter = null;
                }
            }
            /// <summary>
            /// Controls interpolation of text rotation slopes and side slopes. 
            /// </summary>
            public double InterpolationTolerance
            {
                get { return m_interpolationTolerance; }
                set { m_interpolationTolerance = value; }
            }

            /// <summary>
            /// Returns a list of the DTM feature types required to import the options in the filter or filter group.
            /// </summary>
            public List<DTMFeatureType> GetRequiredFeatureTypes()
            {
                List<DTMFeatureType> retVal = new List<DTMFeatureType>();
                if (ByFilter)
                {
                    retVal.Add(Helpers.ConvertFromSurfaceFeatureType(Convert.ToInt32(Filter.FeatureType)));
                }
                else if (ByFilterGroup)
                {
                    foreach (DTMFilter filter in FilterGroup.FilterList)
                    {
                        DTMFeatureType featureType = Helpers.ConvertFromSurfaceFeatureType(Convert.ToInt32(filter.FeatureType));
                        if (!retVal.Contains(featureType))
                            retVal.Add(featureType);
                    }
                }
                return retVal;
            }

        }
    }
}
