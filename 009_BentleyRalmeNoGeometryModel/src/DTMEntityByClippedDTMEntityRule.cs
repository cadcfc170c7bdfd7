/*
 * Builds a terrain model by clipping a copy of a referenced DTM with closed plan boundaries. Each
 * boundary can be offset horizontally first, and the result can be shifted vertically afterwards.
 * The constructor registers the source DTM, the boundary linear entities and the offset entries,
 * creates an empty target DTM entity with this rule as one of its sources, and runs a first
 * update. OnPreEvaluation records how many sources the target has, and ConstructTarget reads that
 * count to decide whether to append its result to the rolled-back target or return it alone.
 * Problems found during a build are recorded as object statuses under code 1700u, which
 * ConstructTarget clears at the start of each run.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    using System.Collections.Generic;
    using Bentley.GeometryNET;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.TerrainModelNET;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.TerrainModel;
    using System;
    using Bentley.RalmeNo.Model;

    /// <summary>
    /// Implements a feature where the source is a DTM.
    /// </summary>
    public class DTMEntityByClippedDTMEntityRule : DTMEntitySourceRule
        {
        public enum EntryTag
            {
            VerticalOffset = 0,

            ClipMethod,

            HorizontalOffset,
            }

        /// <summary>
        /// Keys for the references: one for the single mandatory source DTM, and one shared by
        /// every optional boundary element, so all boundaries are listed under the same key.
        /// </summary>
        private enum ReferenceTag : uint
            {
            ReferencedDTMEntity,

            ReferencedBoundaryElements,
            }

		protected DTMEntityByClippedDTMEntityRule ()
			{
			}

        /// <summary>
        /// Creates an uninitialized Rule
        /// </summary>
        internal static DTMEntityByClippedDTMEntityRule Create()
            {
            return new DTMEntityByClippedDTMEntityRule();
            }

        /// <summary>
        /// Registers the source DTM as mandatory and every boundary as an optional reference under
        /// one key, stores both offsets as entries and keeps the clip method in a field. The target
        /// DTM entity is created around an empty DTM and given this rule as a source before
        /// UpdateDTM runs the first build. An empty boundary list is accepted, and ConstructTarget
        /// then clips nothing.
        /// </summary>
        public DTMEntityByClippedDTMEntityRule(CivilModel civilModel, DTMEntity referenceDTMEntity, List<LinearEntity> referenceBoundaryLinearElements, DistanceEntry horizontalOffset, DeltaZEntry verticalOffset, Bentley.RalmeNo.Objects.OptionEntry<DTMClippingMethod> clipMethod, IDTMEntityFactory factory) : base(civilModel)
			{

			AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedDTMEntity, referenceDTMEntity);

            foreach (LinearEntity boundaryEntity in referenceBoundaryLinearElements)
				{
				AddNotMandatoryReferenceEntity((uint) ReferenceTag.ReferencedBoundaryElements, boundaryEntity, false);
				}

			AddEntry((uint) EntryTag.HorizontalOffset, horizontalOffset);
			AddEntry((uint) EntryTag.VerticalOffset, verticalOffset);
			// Unlike the offsets, the clip method is not stored as an entry, so GetEntry,
			// ReplaceEntry and CheckIntegrity never see it.
			this.m_clipMethod = clipMethod;

			SetTargetDTMEntity (factory.CreateDTMEntity (new DTM ()));
			TargetDTMEntity.AddSource (this);
			
			UpdateDTM(null);
			}		

		/// <summary>
		/// Stores a shallow copy of the given entry rather than the entry itself. It adds the copy
		/// when no vertical offset exists and replaces the current one otherwise; a null argument
		/// throws at ShallowCopy.
		/// </summary>
		public void SetVerticalOffset(DeltaZEntry verticalOffset)
			{
			if (VerticalOffset == null)
				{
				AddEntry((uint) EntryTag.VerticalOffset, verticalOffset.ShallowCopy());
				}
			else
				{
				ReplaceEntry((uint) EntryTag.VerticalOffset, VerticalOffset, verticalOffset.ShallowCopy());
				}
		}

		public DeltaZEntry VerticalOffset
			{
			// CheckIntegrity treats a null result here as a missing vertical offset.
			get { return (DeltaZEntry) GetEntry((uint) EntryTag.VerticalOffset); }
			}

		public DistanceEntry HorizontalOffset
			{
			get { return (DistanceEntry) GetEntry((uint) EntryTag.HorizontalOffset); }
			}

		/// <summary>
		/// Builds a new list on every read by casting each boundary reference to LinearEntity, so
		/// callers can change the list without touching the rule's references; a reference of
		/// another type throws InvalidCastException.
		/// </summary>
		public List<LinearEntity> ReferenceBoundaryLinearElements
			{
			get
				{
				List<LinearEntity> boundaryLinearElements = new List<LinearEntity>();

				foreach (RalmeNo.Model.Entity entity in GetReferenceEntities((uint) ReferenceTag.ReferencedBoundaryElements))
					{
					boundaryLinearElements.Add((LinearEntity) entity);
					}

				return boundaryLinearElements;
				}
			}

		public DTMEntity ReferenceDTMEntity
			{
			get { return GetReferenceEntity<DTMEntity>((uint) ReferenceTag.ReferencedDTMEntity); }
			}

        public Bentley.RalmeNo.Objects.OptionEntry<DTMClippingMethod> ClippingMethod
        {
            get { return m_clipMethod; }
            set { m_clipMethod = value; }
        }

		/// <summary>
		/// Logs each missing required input separately after the base checks. Boundaries and the
		/// clip method are not checked, so a rule with no boundaries passes.
		/// </summary>
		protected override void CheckIntegrity(ModelIntegrityReport report)
			{
			base.CheckIntegrity(report);

			if (null == ReferenceDTMEntity)
				{
			    report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
				}
			if (null == VerticalOffset)
				{
			    report.AddLog(true, this, " : Missing VerticalOffset.");
				}
			if (null == HorizontalOffset)
				{
			    report.AddLog(true, this, " : Missing HorizontalOffset.");
				}
			}

        /// <summary>
        /// Returns Rejected only when the target DTM entity is among the changes and is the only
        /// distinct changed object. For example, events for the target alone reject, while events
        /// for the target plus the source DTM accept. Otherwise the method accepts and, when a
        /// target exists, stores its source count for ConstructTarget.
        /// </summary>
        protected override TargetEvaluationStatus OnPreEvaluation(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents)
            {
            if (TargetDTMEntity != null)
                {
                bool amIDelete = false;
                List<object> changedReferencedObjectIds = new List<object>();
                foreach (Bentley.RalmeNo.Objects.ObjectChangeInfo change in changeEvents)
                    {
                    // Repeated events for the same object are counted once, so several changes to
                    // the target alone still give a distinct count of one.
                    if (!changedReferencedObjectIds.Contains(change.CLRObject))
                        {
                        changedReferencedObjectIds.Add(change.CLRObject);
                        }
                    if (TargetDTMEntity == change.CLRObject)
                        {
                        amIDelete = true;
                        }
                    }

                if (amIDelete && changedReferencedObjectIds.Count == 1)
                    {
                    return TargetEvaluationStatus.Rejected;
                    }
                }

            if (TargetDTMEntity != null)
                {
                // ConstructTarget reads this count: more than one source means this rule's result
                // is appended to the rolled-back target DTM instead of replacing it.
                CurrentNumberOfSources = TargetDTMEntity.GetAllDTMEntitySources(objectSpace).Count;
                }

            return TargetEvaluationStatus.Accepted;
            }

        /// <summary>
        /// This will construct the DTM with the clipping method.
        /// </summary>
        protected override DTM ConstructTarget()
			{
						
			// Any exception below is caught and logged, and the method then returns null. It also
			// returns null for a boundary with too few stroked points or one that is not closed,
			// so only a fully clipped and triangulated DTM is returned.
			try
				{
				List<LinearEntity> boundaryLinearElements = ReferenceBoundaryLinearElements;
                // Clears the clipping status left by an earlier run before this run can add a new
                // one.
                RemoveObjectStatus(1700u);

                LinearElement offsetElement;
                DTM targetDTM = null;
                // With several sources the build starts from the rolled-back target, so the other
                // sources' contributions are kept and this result is appended to them.
                if (CurrentNumberOfSources > 1)
                    {
                    targetDTM = RollbackTargetDTM();
                    }
                // Clipping works on a clone, so the referenced entity's DTM is not altered by this
                // method.
                DTM referenceDTM = ReferenceDTMEntity.DTM.Clone();

				DTM clippingDTM = new DTM();

				// Each boundary clips the result of the previous one, so clips accumulate in list
				// order; an empty list leaves the clone unclipped.
				for (int i = 0; i < boundaryLinearElements.Count; i++)
					{
                    LinearEntity boundaryLinearEntity = boundaryLinearElements[i];
                    // A zero horizontal offset uses the plan geometry as it is; any other value,
                    // positive or negative, goes through GetOffsetElement.
                    if (HorizontalOffset.Value != 0)
                        {
                        offsetElement = boundaryLinearEntity.PlanGeometry.GetOffsetElement(HorizontalOffset.Value);
                        }
                    else
                        {
                        offsetElement = boundaryLinearEntity.PlanGeometry;
                        }
					LinearPointCollection pointCollection = offsetElement.StrokeByChord (Helpers.DefaultCurveStroking);
                    // Fewer than four stroked vertices end the build with null and record no
                    // status.
                    if (pointCollection.Count < 4)
                        {
                        return null;
                        }
                    DPoint3d[] clippingPoints = pointCollection.GetVertices();
                    // An open boundary records a warning with both localized texts. The warning is
                    // placed at the first vertex in the target's geometric space when it has one
                    // and is otherwise recorded without a location; the build then returns null.
                    if (!DTMEntityErrorFactory.IsElementClosed(clippingPoints))
                        {
                        if (TargetDTMEntity != null && TargetDTMEntity.GeometricSpace != null)
                            {
                            AddGeometricObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning, 1700u, TargetDTMEntity.Name, StringLocalizer.Instance.GetLocalizedString("ClippingFailed"), StringLocalizer.Instance.GetLocalizedString("ClippingElementMustBeClosed"), clippingPoints[0], TargetDTMEntity.GeometricSpace);
                            }
                        else
                            {
                            AddObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning, 1700u, TargetDTMEntity.Name, StringLocalizer.Instance.GetLocalizedString("ClippingFailed"), StringLocalizer.Instance.GetLocalizedString("ClippingElementMustBeClosed"));
                            }
                        return null;
                        }
                    // Clips the clone in place with the chosen method; any horizontal offset is
                    // already in these vertices.
                    referenceDTM.Clip(pointCollection.GetVertices(), ClippingMethod.Value);
					}

                // Both calls take this rule's UserTag, so the features produced here carry it when
                // they are appended to a shared target.
                CivilDTM.SetUserTagForAllFeatures(referenceDTM, UserTag);
                CivilDTM.ConvertPointsToPointFeatures (referenceDTM, UserTag, 1000);
                // A zero vertical offset skips the shift; any other value shifts the clipped
                // elevations by that delta.
                if (VerticalOffset.Value != 0 && referenceDTM != null)
                    {
                    referenceDTM.OffsetDeltaElevation(VerticalOffset.Value);
                    }

                //If we have multiple sources then we need to append the current results
                if (targetDTM != null)
                    {
                    // referenceDTM is disposed right after Append, and only targetDTM is returned.
                    targetDTM.Append(referenceDTM);
                    referenceDTM.Dispose();
                    }
                else
                    {
                    targetDTM = referenceDTM;
                    }
                // The returned model is triangulated in both cases, whether it is an appended
                // target or a lone clip.
                targetDTM.Triangulate();
                return targetDTM;

				}
			catch (Exception e)
			    {
				// A failure in any step is reported under the clipping tag, which the next run clears.
				AddObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 1700u, TargetDTMEntity != null ? TargetDTMEntity.Name : "Terrain Element", StringLocalizer.Instance.GetLocalizedString("ClippingFailed"), StringLocalizer.Instance.GetLocalizedString("ClippingFailed") + " - " + e.Message);
				}

			return null;
            }

        /// <summary>
        /// Even-odd test in plan, using X and Y only: the result toggles for each edge crossed by a
        /// vertical line running upward from the point. A polygon with fewer than three points
        /// counts as outside.
        /// </summary>
        private bool PointInPolygon(LinearPoint comparePoint, LinearPointCollection clippingPoints)
            {
            bool isInPoly = false;
            if (clippingPoints.Count < 3)
                {
                return isInPoly;
                }

            // Starting from the last vertex makes the first edge the closing edge from the last
            // point to the first, so the ring needs no repeated end point.
            DPoint3d vertex1 = new DPoint3d(clippingPoints.Item(clippingPoints.Count - 1).Coordinates.X, clippingPoints.Item(clippingPoints.Count - 1).Coordinates.Y);
            DPoint3d vertex2;
            for (int i = 0; i < clippingPoints.Count; i++)
                {
                vertex2 = new DPoint3d(clippingPoints.Item(i).Coordinates.X, clippingPoints.Item(i).Coordinates.Y);

                DPoint3d left, right;
                // Ordering the edge ends by X keeps right.X - left.X non-negative, so the sign
                // test below is never flipped.
                if (vertex2.X > vertex1.X)
                    {
                    left = vertex1;
                    right = vertex2;
                    }
                else
                    {
                    left = vertex2;
                    right = vertex1;
                    }

                // True only when the point's X lies within the edge's X span, open on one side. A
                // vertex directly above or below the point is therefore counted for exactly one of
                // its two edges, and vertical edges never pass.
                if ((vertex2.X < comparePoint.Coordinates.X) == (comparePoint.Coordinates.X <= vertex1.X))
                    { /* edge "open" at one end */
                    // Toggles when the point lies below the edge's line at the point's X. Example:
                    // for the square (0,0),(2,0),(2,2),(0,2) and the point (1,1), only the bottom
                    // and top edges pass the span test. The bottom edge gives 1*2 < 0*1, which is
                    // false; the top edge gives (1-2)*2 = -2 < 0, which is true, so one toggle
                    // marks the point inside.
                    if ((comparePoint.Coordinates.Y - left.Y) * (right.X - left.X) < (right.Y - left.Y) * (comparePoint.Coordinates.X - left.X))
                        {
                        isInPoly = !isInPoly;
                        }
                    }
                vertex1 = vertex2;
                }

            return isInPoly;
            }

        /// <summary>
        /// Features produced by this rule fall in the clipping user-tag range.
        /// </summary>
        protected internal override Bentley.RalmeNo.GeometryModel.DTMFeatureUserTagRange UserTagRange
            {
            get { return DTMFeatureUserTagRange.DTMFeaturesFromClipping; }
            }

        public override string SourceName
        {
            get { return StringLocalizer.Instance.GetLocalizedString("TerrainClippingSource"); }
        }

        public override string IconName
        {
            get { return "Civil_DTM_ClippingOffset"; }
        }

        /// <summary>
        /// Defaults to the internal clipping method when the rule is built through Create; the
        /// public constructor replaces it with the caller's option.
        /// </summary>
        private OptionEntry<DTMClippingMethod> m_clipMethod = new OptionEntry<DTMClippingMethod> (DTMClippingMethod.Internal);
        }
    }
