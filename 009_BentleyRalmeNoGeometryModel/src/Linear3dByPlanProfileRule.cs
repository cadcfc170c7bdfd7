/*
 * Rules that rebuild a plan element's 3D geometry from its plan geometry and an active profile.
 * One subclass writes the active 3D geometry and the other writes the 3D geometry stored under a
 * ProfileType Tag. The rule framework uses GetInterests and HasImpact to decide whether a change
 * concerns the rule, then calls Evaluate. Evaluate either deletes the rule and its 3D entities
 * when the plan element or its target entity is null, or calls ConstructTarget and stores the
 * result. ConstructTarget picks a builder by which side defines intervals; each builder samples
 * the compound plan/profile element into points, clips them and joins the linestrings, with null
 * standing for no geometry.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections.Generic;
using System;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Base for Active3dByPlanProfileRule and TaggedLinear3dByPlanProfileRule. It implements the
    /// IRule and IModelRule members once and leaves Evaluate and GetImpactOnTargets to the
    /// subclasses, which build their geometry through ConstructTarget.
    /// </summary>
    internal abstract class Linear3dByPlanProfileRule : Active3dRule, IModelRule
        {
        /// <summary>
        /// Backs the subclasses' parameterless constructors, which their static Create methods use.
        /// </summary>
        protected Linear3dByPlanProfileRule () { }

        internal Linear3dByPlanProfileRule ( ProfileEntity activeProfile ) : base ( activeProfile ) { }

        /*******************************************************/
        /*************** IRule Implementation ******************/
        /*******************************************************/

        #region IRule impl

        bool IRule.IsInterestedByPresentationChanges { get { return false; } }

        bool IRule.IsInterestedByChangeForPresentation { get { return false; } }

        /// <summary>
        /// The rule keeps no rule state of its own: reads always return the default RuleState and
        /// writes are discarded.
        /// </summary>
        RuleState IRule.RuleState
            {
            get { return default ( RuleState ); }
            set { }
            }

        bool IRule.EvaluateOnNew { get { return false; } }

        bool IRule.EvaluateWhenReadOnly { get { return false; } }

        /// <summary>
        /// PlanElement is always yielded, and the active profile only when one is set, so a rule
        /// with no profile still reacts to plan changes. The values are produced lazily, when the
        /// caller enumerates.
        /// </summary>
        IEnumerable<RuleInterestReference> IRule.GetInterests ()
            {
            yield return new RuleInterestReference ( PlanElement );

            if ( ActiveProfileEntity != null )
                {
                yield return new RuleInterestReference ( ActiveProfileEntity );
                }
            }

        bool IRule.CanHaveManyInterests { get { return false; } }

        ISynchronizableRule IRule.AsSynchronizable { get { return null; } }

        #endregion //IRule impl

        #region IModelRule impl

        /// <summary>
        /// The explicit interface members forward to the protected abstract ones, so each subclass
        /// supplies its own evaluation and impact list.
        /// </summary>
        RuleEvaluationReport IModelRule.Evaluate ( IObjectTracker objectTracker,
                                                   IEnumerable<ObjectChangeInfo> changeEvents,
                                                   DependencyCycleInfo transactionInfo)
            {
            return Evaluate ( objectTracker,
                              changeEvents,
                              transactionInfo );
            }

        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets ()
            {
            return GetImpactOnTargets ();
            }

        /// <summary>
        /// The rule is evaluated only in response to changes, and HasImpact filters which ones.
        /// </summary>
        EvaluationMode IRule.EvaluationMode { get { return EvaluationMode.OnChanges; } }

        /// <summary>
        /// Each type branch below returns directly. A ProfileEntity or LinearEntity2dInPlan change
        /// that fails its own tests therefore never reaches the later checks.
        /// </summary>
        bool IRule.HasImpact ( ObjectChangeInfo changeInfo )
            {
            // actual or interval profile changed pointing to a Linear3dByPlanProfileRule.
            if ( changeInfo.IsOnRelationship && changeInfo.ObjectType.IsSubclassOf ( typeof ( Linear3dByPlanProfileRule ) ) )
                {
                return true;
                }

            // For a ProfileEntity change, only the rule's own ActiveProfileEntity counts. That
            // profile returns true for a relationship change whose ProfileEntity target was
            // deleted, an application-data change, or an embedded change on a LinearEntity2d
            // subclass. Any other profile, or any other change on this profile, returns false.
            if ( changeInfo.ObjectType == typeof ( ProfileEntity ) )
                {
                var profileEntity = changeInfo.CLRObject as ProfileEntity;

                if ( profileEntity != null && profileEntity.Equals ( ActiveProfileEntity ) )
                    {
                    // Pointing ActiveProfile was changed/replaced/deleted
                    if ( changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.TargetCLRObject.GetType () == typeof ( ProfileEntity ) &&
                         changeInfo.RelationshipChangeInfo.TargetIsDeleted )
                        return true;

                    // Profile Horizontal Geometry(False)/Profile Vertical Geometry(False) changed.
                    if ( changeInfo.IsOnApplicationData || (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.ObjectType.IsSubclassOf(typeof(LinearEntity2d))) )
                        return true;
                    }

                // No change could thereby affect this rule
                return false;
                }

            // If the current plan element was affected the model rule should be evaluated. currently the rule is stored in CifAttributes of the element.
            if ( changeInfo.ObjectType == typeof ( LinearEntity2dInPlan ) )
                {
                // the toggle is an attribute of a LinearElement
                if ( changeInfo.IsOnApplicationData || (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.IsOnApplicationData && changeInfo.EmbeddedObjectChange.ObjectType.IsSubclassOf(typeof(LinearEntity2d)) ) )
                    return true;

                // This branch is chosen by object type alone; the changed LinearEntity2dInPlan is
                // not compared with PlanElement. Relationship changes count only when the relation
                // class name matches one of these two names exactly, either the link to the active
                // 3D entity or the interval link.
                if ( changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.RelationClass.Name == "LinearEntity2dInPlan__LinearEntity3d_Active" )
                    return true;

                if ( changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.RelationClass.Name == "LinearEntity2d__LinearEntity2d_Interval" )
                    return true;

                // Every other change on a LinearEntity2dInPlan is ignored.
                return false;
                }

            // The type comparison is exact, so application-data changes on a
            // TaggedLinear3dByPlanProfileRule do not return true here.
            if ( changeInfo.IsOnApplicationData && changeInfo.ObjectType == typeof ( Active3dByPlanProfileRule ) )
                {
                return true;
                }

            return false;
            }

        #endregion //IModelRule impl


        /// <summary>
        /// Reached through IModelRule.Evaluate with the framework's tracker. The implementations
        /// below either rebuild the target geometry or delete the rule.
        /// </summary>
        protected abstract RuleEvaluationReport Evaluate ( IObjectTracker objectSpace,
                                                           IEnumerable<ObjectChangeInfo> changeEvents,
                                                           DependencyCycleInfo transactionInfo );

        /// <summary>
        /// Lists the 3D entities that an evaluation may change.
        /// </summary>
        protected abstract IEnumerable<RuleImpactOnTarget> GetImpactOnTargets ();

        /// <summary>
        /// Builds one entry per plan interval. Each interval is clipped to the extent of the
        /// profiled points on the extended plan geometry. An interval that is empty or inverted
        /// after clipping adds a null entry, so the list keeps one slot per interval.
        /// </summary>
        private List<LinearElement> BaseGeometryWithPlanIntervals ()
            {
            var intervalGeometry = new List<LinearElement> ();

            var profileGeom = ActiveProfileEntity.BaseProfileGeometry;
            // Helpers returns the offset between the base geometry and the interval-extended
            // geometry. Shifting the profile along X by its negative lets the profile be paired
            // with the extended geometry in CompoundElement. A zero shift keeps the original
            // profile object.
            var shift = Helpers.GetProfileShiftForExtendedGeoemtry ( PlanElement.BaseGeometry, PlanElement.BaseIntervalExtendedGeometry );

            if ( shift != 0 )
                {
                profileGeom = ActiveProfileEntity.BaseProfileGeometry.GetShiftedProfileAlongX ( -1 * shift );
                }

            // Built once and reused for every interval; only the point collection is fetched again
            // for each interval.
            var compoundN = new CompoundElement ( PlanElement.BaseIntervalExtendedGeometry, profileGeom );
            foreach ( var logicalIntervalGeom in PlanElement.GetIntervalGeometry () )
                {
                 // Collects this interval's pieces; at most one is added here, and an empty list
                 // ends as a null entry. The point collection is fetched again for each interval
                 // because InsertPoint and SetRangeByParam change it in place.
                 var containerList = new List<LinearElement> ();

                // re-calc intervals on the same latest profile
                LinearPointCollection basePointCollection = GetLinearPointCollectionInternal ( compoundN );


                // The interval ends are projected perpendicularly onto the extended geometry to
                // get their parameters on it.
                var first = PlanElement.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular ( logicalIntervalGeom.StartPoint.Coordinates );
                var last = PlanElement.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular ( logicalIntervalGeom.EndPoint.Coordinates );

                // needed to ensure they do not overlap
                if ( basePointCollection.Count > 1 )
                {

                    // first1 and last1 start as the parameters of the first and last profiled
                    // points and are then narrowed to the interval.
                    var first1 = basePointCollection[0].Parameter;
                    var last1 = basePointCollection[basePointCollection.Count - 1].Parameter;

                    // Example: the profiled points span parameters 0.1 to 0.9 and the interval
                    // projects to 0.3 to 0.6. Both ends fall inside, so both are inserted and the
                    // range becomes 0.3 to 0.6. For an interval at 0.95 to 1.0, first1 becomes
                    // 0.95 while last1 stays 0.9, which leads to the null entry below.
                    if ( first.Parameter > first1 )
                    {
                        basePointCollection.InsertPoint ( first.Coordinates, true );
                        first1 = first.Parameter;
                    }

                    if ( last.Parameter < last1 )
                    {
                        basePointCollection.InsertPoint ( last.Coordinates, true );
                        last1 = last.Parameter;
                    }
                    // No overlap between the interval and the profiled range, so a null entry keeps
                    // its slot.
                    if ( last1 <= first1 )
                    {
                        intervalGeometry.Add ( null );
                        continue;
                    }

                    // Trims the collection to the clipped parameter range before it is split into
                    // linestrings.
                    basePointCollection.SetRangeByParam ( first1, last1 );

                    // Helpers splits the points into separate linestrings where the profile
                    // definition has gaps. One result is used as it is, several are joined in a
                    // LinearComplex, and none gives a null piece.
                    var multipleLines = Helpers.GetLinestringsWithGaps ( compoundN.ProfileDefinition, basePointCollection );

                    if ( multipleLines.Count == 1 )
                    {
                        containerList.Add ( multipleLines[0] );
                    }
                    else if ( multipleLines.Count > 1 )
                    {
                        containerList.Add ( new LinearComplex ( multipleLines.ToArray () ) );
                    }
                    else
                    {
                        containerList.Add ( null );
                    }
                }

                // Reduces the pieces to one entry: the single piece, a LinearComplex of several,
                // or null when nothing was collected, for example when the point collection had
                // one point or none.
                if ( containerList.Count == 1 )
                {
                    intervalGeometry.Add ( containerList[0] );
                }
                else if ( containerList.Count > 1 )
                {
                    intervalGeometry.Add ( new LinearComplex ( containerList.ToArray () ) );
                }
                else
                {
                    intervalGeometry.Add ( null );
                }
              
                }

            return intervalGeometry;
          }

        /// <summary>
        /// Builds entries from profile intervals, reading each interval's start and end X as
        /// distances along the interval-extended plan geometry. The whole collection is used when
        /// both ends land near the extended geometry's ends; otherwise it is clipped. An interval
        /// whose collection ends with one point or none adds no entry, so the result can be shorter
        /// than the interval list.
        /// </summary>
        private List<LinearElement> BaseGeometryWithProfileIntervals ()
            {
            var intervalGeometry = new List<LinearElement> ();

            var profileGeom = ActiveProfileEntity.BaseProfileGeometry;

            // The profile gets the same shift as in the plan-interval builder, so both builders
            // sample an equivalent compound element.
            var shift = Helpers.GetProfileShiftForExtendedGeoemtry (PlanElement.BaseGeometry, PlanElement.BaseIntervalExtendedGeometry);
            if(shift != 0)
            {
            profileGeom = ActiveProfileEntity.BaseProfileGeometry.GetShiftedProfileAlongX (-1 * shift);
            }
            var compoundN = new CompoundElement(PlanElement.BaseIntervalExtendedGeometry, profileGeom);
            foreach (LinearElement logicalIntervalGeom in ActiveProfileEntity.GetIntervalGeometry ())
                {
                // re-calc intervals on the same latest profile
                var containerList = new List<LinearElement> ();

                var basePointCollection = GetLinearPointCollectionInternal ( compoundN );

                // Offset 0 places the point on the extended geometry itself, taking the profile X
                // as the distance along it.
                var first = PlanElement.BaseIntervalExtendedGeometry.GetPointAtDistanceOffset(logicalIntervalGeom.StartPoint.Coordinates.X, 0);
                var last = PlanElement.BaseIntervalExtendedGeometry.GetPointAtDistanceOffset(logicalIntervalGeom.EndPoint.Coordinates.X, 0);
                // Clipping is skipped only when both ends coincide with the extended geometry's
                // ends within the ComparisonHelpers tolerance.
                if ( !ComparisonHelpers.PointsNearEqual ( first.Coordinates, PlanElement.BaseIntervalExtendedGeometry.StartPoint.Coordinates ) ||
                     !ComparisonHelpers.PointsNearEqual ( last.Coordinates, PlanElement.BaseIntervalExtendedGeometry.EndPoint.Coordinates ) )
                {
                        // A near-equal end is replaced by the exact start or end point, so a
                        // tolerance-sized gap does not leave a sliver at that end.
                        if(ComparisonHelpers.PointsNearEqual ( first.Coordinates, PlanElement.BaseIntervalExtendedGeometry.StartPoint.Coordinates ))
                        {
                            first = PlanElement.BaseIntervalExtendedGeometry.StartPoint;
                        }
                        if (ComparisonHelpers.PointsNearEqual(last.Coordinates, PlanElement.BaseIntervalExtendedGeometry.EndPoint.Coordinates))
                        {
                            last = PlanElement.BaseIntervalExtendedGeometry.EndPoint;
                        }

                        // Both ends are inserted as vertices, so the range set next starts and
                        // ends exactly on them.
                        basePointCollection.InsertPoint ( first.Coordinates, true );
                    basePointCollection.InsertPoint ( last.Coordinates, true );
                    basePointCollection.SetRangeByParam ( first.Parameter, last.Parameter );
                }

                // This count check runs after clipping, so an interval whose clipped range keeps
                // one point or none is skipped.
                if ( basePointCollection.Count > 1 )
                    {
                    var multipleLines = Helpers.GetLinestringsWithGaps ( compoundN.ProfileDefinition, basePointCollection );

                    if ( multipleLines.Count == 1 )
                        {
                        containerList.Add ( multipleLines[0] );
                        }
                    else if ( multipleLines.Count > 1 )
                        {
                        containerList.Add ( new LinearComplex ( multipleLines.ToArray () ) );
                        }
                    else
                        {
                        containerList.Add ( null );
                        }
                    }

                if ( containerList.Count == 1 )
                    {
                    intervalGeometry.Add ( containerList[0] );
                    }
                else if ( containerList.Count > 1 )
                    {
                    intervalGeometry.Add ( new LinearComplex ( containerList.ToArray () ) );
                    }
                }

            return intervalGeometry;
            }

        /// <summary>
        /// Builds one entry per plan interval from the overlaps of that interval with each profile
        /// interval, measured by DistanceAlong on the extended geometry. Example: a plan interval
        /// from 0 to 100 with profile intervals from 0 to 40 and 60 to 120 gives the pieces 0 to 40
        /// and 60 to 100, which are joined into one LinearComplex. A plan interval that touches no
        /// profile interval gives null.
        /// </summary>
        private List<LinearElement> BaseGeometryWithPlanAndProfileIntervals ()
            {
            var intervalGeometry = new List<LinearElement> ();

            var profileGeom = ActiveProfileEntity.BaseProfileGeometry;
            var shift = Helpers.GetProfileShiftForExtendedGeoemtry(PlanElement.BaseGeometry, PlanElement.BaseIntervalExtendedGeometry);
            if(shift != 0)
                {
                profileGeom = ActiveProfileEntity.BaseProfileGeometry.GetShiftedProfileAlongX (-1 * shift);
                }

            var compoundN = new CompoundElement (PlanElement.BaseIntervalExtendedGeometry, profileGeom);
            foreach (var logicalIntervalGeom in PlanElement.GetIntervalGeometry ())
                {
                var containerList = new List<LinearElement> ();

                var planIntervalStart = PlanElement.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular ( logicalIntervalGeom.StartPoint.Coordinates );
                var planIntervalEnd = PlanElement.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular ( logicalIntervalGeom.EndPoint.Coordinates );
                // first is set once per plan interval and carries over between profile intervals,
                // while last restarts from the plan interval end for each profile interval.
                var first = planIntervalStart;
                // Each profile interval gets a fresh point collection because the clipping below
                // changes it in place.
                foreach (var profileIntervalGeom in ActiveProfileEntity.GetIntervalGeometry () )
                    {
                    // re-calc intervals on the same latest profile horizontal geometry
                    var basePointCollection = GetLinearPointCollectionInternal ( compoundN );

                    var last = planIntervalEnd;
                    var profileIntervalStart = PlanElement.BaseIntervalExtendedGeometry.GetPointAtDistanceOffset ( profileIntervalGeom.StartPoint.Coordinates.X, 0 );
                    var profileIntervalEnd = PlanElement.BaseIntervalExtendedGeometry.GetPointAtDistanceOffset ( profileIntervalGeom.EndPoint.Coordinates.X, 0 );


                    // A profile interval lying wholly before or after the current range
                    // contributes nothing.
                    if (profileIntervalEnd.DistanceAlong < first.DistanceAlong ||
                        profileIntervalStart.DistanceAlong > last.DistanceAlong)
                        continue;

                    // The range becomes the intersection: the later of the two starts and the
                    // earlier of the two ends.
                    if ( profileIntervalStart.DistanceAlong > first.DistanceAlong )
                        {
                        first = profileIntervalStart;
                        }

                    if (profileIntervalEnd.DistanceAlong < last.DistanceAlong)
                        {
                        last = profileIntervalEnd;
                        }

                    // Uses the same near-end snapping and clipping as the profile-only builder.
                    if ( !ComparisonHelpers.PointsNearEqual ( first.Coordinates, PlanElement.BaseIntervalExtendedGeometry.StartPoint.Coordinates ) ||
                           !ComparisonHelpers.PointsNearEqual ( last.Coordinates, PlanElement.BaseIntervalExtendedGeometry.EndPoint.Coordinates ) )
                        {

                        if ( ComparisonHelpers.PointsNearEqual ( first.Coordinates, PlanElement.BaseIntervalExtendedGeometry.StartPoint.Coordinates ) )
                            {
                            first = PlanElement.BaseIntervalExtendedGeometry.StartPoint;
                            }
                        if ( ComparisonHelpers.PointsNearEqual ( last.Coordinates, PlanElement.BaseIntervalExtendedGeometry.EndPoint.Coordinates ) )
                            {
                            last = PlanElement.BaseIntervalExtendedGeometry.EndPoint;
                            }

                        basePointCollection.InsertPoint ( first.Coordinates, true );
                        basePointCollection.InsertPoint ( last.Coordinates, true );
                        basePointCollection.SetRangeByParam ( first.Parameter, last.Parameter );
                    }

                    // Each overlapping profile interval adds at most one piece, which is split at
                    // profile gaps the same way as in the other builders.
                    if ( basePointCollection.Count > 1 )
                        {
                        var multipleLines = Helpers.GetLinestringsWithGaps ( compoundN.ProfileDefinition, basePointCollection );

                        if ( multipleLines.Count == 1 )
                            {
                            containerList.Add ( multipleLines[0] );
                            }
                        else if ( multipleLines.Count > 1 )
                            {
                            containerList.Add ( new LinearComplex ( multipleLines.ToArray () ) );
                            }
                        else
                            {
                            containerList.Add ( null );
                            }
                        }
                    }

                // Several overlapping profile intervals give several pieces, which become one
                // LinearComplex entry for this plan interval.
                if ( containerList.Count == 1 )
                    {
                    intervalGeometry.Add ( containerList[0] );
                    }
                else if ( containerList.Count > 1 )
                    {
                    intervalGeometry.Add ( new LinearComplex ( containerList.ToArray () ) );
                    }
                else
                    {
                    intervalGeometry.Add ( null );
                    }
                }

            return intervalGeometry;
            }

        /// <summary>
        /// Handles the case with no intervals on either side. It samples the base class's
        /// CompoundElement, and no shift is applied here. It returns one linestring, a
        /// LinearComplex when gaps split it, or null when there are fewer than two points or no
        /// linestrings.
        /// </summary>
        private LinearElement BaseGeometry ()
            {
            var linestringArray = new List<LinearElement> ();
            var compoundN = CompoundElement;
            LinearPointCollection basePointCollection = GetLinearPointCollectionInternal ( compoundN );
            if ( basePointCollection == null || basePointCollection.Count <= 1)
                    return null;

                linestringArray = Helpers.GetLinestringsWithGaps (compoundN.ProfileDefinition, basePointCollection);
                if ( linestringArray.Count == 1 )
                    {
                    return linestringArray[0];
                    }
                else if ( linestringArray.Count > 1 )
                    {
                    return new LinearComplex ( linestringArray.ToArray () );;
                    }
            return null;
            }
        /// <summary>
        /// Entry point for both subclasses. Without a profile, or with one whose State is not
        /// Valid, it returns placeholders: IntervalsCount nulls when the plan defines intervals,
        /// otherwise a single null.
        /// </summary>
        protected List<LinearElement> ConstructTarget ()
            {
            if ( ActiveProfileEntity == null || ActiveProfileEntity.State != State.Valid )
                {
                var linestrings = new List<LinearElement>();

                if ( PlanElement.IntervalDefinition != null )
                    {
                    for ( int i = 0; i < PlanElement.IntervalsCount; i++ )
                        linestrings.Add ( null );
                    }
                else
                    {
                    linestrings.Add ( null );
                    }

                return linestrings;
                }

            // has both interval - divide segment in 2
			if ( PlanElement.IntervalDefinition != null && ActiveProfileEntity.IntervalDefinition != null )
                return BaseGeometryWithPlanAndProfileIntervals ();

            // The case where both sides define intervals is checked first. Plan-only intervals
            // come next, then profile-only intervals, each with its own builder.
            if ( PlanElement.IntervalDefinition != null )
                return BaseGeometryWithPlanIntervals ();

            if ( ActiveProfileEntity.IntervalDefinition != null )
                return BaseGeometryWithProfileIntervals ();

            // With no intervals on either side the result is a one-element list, and that element
            // is null when BaseGeometry finds nothing.
            return new List<LinearElement>() {BaseGeometry()};
            }
        }

    /// <summary>
    /// Keeps the plan element's active 3D geometry in step with the plan and the active profile,
    /// writing it through SetActive3dGeometry.
    /// </summary>
    internal class Active3dByPlanProfileRule : Linear3dByPlanProfileRule
        {
        protected Active3dByPlanProfileRule () { }
        
        /// <summary>
        /// Factory over the protected parameterless constructor.
        /// </summary>
        internal static Active3dByPlanProfileRule Create ()
            {
            return new Active3dByPlanProfileRule ();
            }

        internal Active3dByPlanProfileRule ( ProfileEntity activeProfile ) : base ( activeProfile ) { }

        /// <summary>
        /// When evalTargetGeometry is false, no geometry is computed and a list holding one null is
        /// passed on together with the factory.
        /// </summary>
        public override void ConstructLinearEntity3d ( ILinearEntity3dFactory factory, bool evalTargetGeometry )
            {
            // activeProfile.IsSet() may be true, while the profile itself may be invalid.
            List<LinearElement> targetGeometry;
            if ( evalTargetGeometry )
                {
                targetGeometry = ConstructTarget ();
                }
            else
                {
                targetGeometry = new List<LinearElement>() {null};
                }
             
            (ParentLinearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan).SetActive3dGeometry( targetGeometry, factory );
            }

        /// <summary>
        /// Always computes the geometry, and passes a template entity instead of a factory.
        /// </summary>
        public override void ConstructLinearEntity3d ( LinearEntity3d template )
            {
            var targetGeometry = ConstructTarget();
            (ParentLinearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan).SetActive3dGeometry( targetGeometry, template );
            }

        /// <summary>
        /// Recomputes the target from the current plan and profile, then stores it.
        /// </summary>
        private void EvaluateTarget ( IObjectTracker objectSpace)
            {
            var geometry = ConstructTarget();
            
            SetTargetGeometry(objectSpace, geometry);
            }

        /// <summary>
        /// Stores the geometry on PlanElement first, then asks the tracker to persist PlanElement.
        /// When the tracker is null, nothing is persisted here.
        /// </summary>
        private void SetTargetGeometry ( IObjectTracker objectSpace, List<LinearElement> geometry )
        {
            PlanElement.SetActive3dGeometry(geometry);

            if (objectSpace != null)
            {
                objectSpace.PersistChanges(PlanElement);
            }
        }

        /// <summary>
        /// If PlanElement is null or has no active 3D entity, the rule deletes itself. If the plan
        /// element exists, it first marks each interval's active 3D entity for deletion and
        /// persists it. Otherwise it rebuilds the geometry. The returned report is always a new
        /// empty one.
        /// </summary>
        protected override RuleEvaluationReport Evaluate ( IObjectTracker objectSpace,
                                                           IEnumerable<ObjectChangeInfo> changeEvents,
                                                           DependencyCycleInfo transactionInfo )
            {
            if (PlanElement == null || PlanElement.ActiveLinearEntity3d == null)
                {
                // remove the rule and the actual, since plan element may be deleted.
                // this rule should be stateless otherwise this logic may need revisit.
                if ( PlanElement != null )
                    {
                    foreach ( LinearEntity2dInPlan interval in PlanElement.Intervals )
                        {
                        if ( interval.ActiveLinearEntity3d != null )
                            {
                            objectSpace.MarkForDeletion ( interval.ActiveLinearEntity3d );
                            objectSpace.PersistChanges ( interval.ActiveLinearEntity3d );
                            }
                        }
                    }

                objectSpace.MarkForDeletion(this);
                objectSpace.PersistChanges(this);
                }
            else
                {
                EvaluateTarget( objectSpace);
                }

            return new RuleEvaluationReport ();
            }

        /// <summary>
        /// Reports as Changed the plan element's active 3D entity and each interval's non-null one.
        /// Nothing is yielded when PlanElement or its active 3D entity is null. These checks run
        /// lazily, when the caller enumerates.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetImpactOnTargets ()
            {
            if ( PlanElement != null && PlanElement.ActiveLinearEntity3d != null )
                {
                yield return  new RuleImpactOnTarget( Bentley.EC.Persistence.ChangeSetElementState.Changed,
                                                        PlanElement.ActiveLinearEntity3d);

                foreach ( LinearEntity2dInPlan interval in PlanElement.Intervals )
                    {
                    if ( interval.ActiveLinearEntity3d != null )
                        {
                        yield return new RuleImpactOnTarget ( Bentley.EC.Persistence.ChangeSetElementState.Changed,
                                                                interval.ActiveLinearEntity3d );
                        }
                    }
                }
            }
        }

    /// <summary>
    /// Variant of the active rule that targets the 3D entity stored under a ProfileType Tag on the
    /// plan element and on its intervals.
    /// </summary>
    internal class TaggedLinear3dByPlanProfileRule : Linear3dByPlanProfileRule
        {
        /// <summary>
        /// Selects which tagged 3D entity every read, write and deletion in this class uses.
        /// </summary>
        internal ProfileType Tag { get; set; }

        protected TaggedLinear3dByPlanProfileRule () { }

        internal static TaggedLinear3dByPlanProfileRule Create ()
            {
            return new TaggedLinear3dByPlanProfileRule();
            }
        internal TaggedLinear3dByPlanProfileRule ( ProfileType tag, ProfileEntity activeProfile ) : base ( activeProfile )
            {
            Tag = tag;
            }

        /// <summary>
        /// Unlike the active rule, this also replaces an empty computed list with a single null
        /// entry. For example, a profile-interval build in which every interval had too few points
        /// returns an empty list and ends as one null.
        /// </summary>
        public override void ConstructLinearEntity3d ( ILinearEntity3dFactory factory, bool evalTargetGeometry )
            {
            // activeProfile.IsSet() may be true, while the profile itself may be invalid.
            List<LinearElement> targetGeometry = null;
            if ( evalTargetGeometry )
                {
                targetGeometry = ConstructTarget ();
                }

            if ( targetGeometry == null || targetGeometry.Count == 0 )
                targetGeometry = new List<LinearElement>() {null};
            
            (ParentLinearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan).SetTaggedLinear3dGeometry( Tag, targetGeometry, factory );
            }


        /// <summary>
        /// Template variant: computes the geometry and passes it on unchanged, even when the list
        /// is empty.
        /// </summary>
        public override void ConstructLinearEntity3d ( LinearEntity3d template )
            {
            var targetGeometry = ConstructTarget();
            (ParentLinearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan).SetTaggedLinear3dGeometry( Tag, targetGeometry, template );
            }

        private void EvaluateTarget (IObjectTracker objectSpace)
            {
            var geometry = ConstructTarget();

            SetTargetGeometry(objectSpace, geometry);
            }

        /// <summary>
        /// Writes the geometry under Tag, then persists PlanElement when a tracker is given.
        /// </summary>
        private void SetTargetGeometry ( IObjectTracker objectSpace, List<LinearElement> geometry )
            {
            PlanElement.SetTaggedLinear3dGeometry (Tag, geometry);

            if ( objectSpace != null )
                {
                objectSpace.PersistChanges ( PlanElement );
                }
            }

        /// <summary>
        /// Uses the same delete-or-rebuild logic as the active rule, keyed by Tag. If PlanElement
        /// is null or has no entity for Tag, each interval's entity for Tag is deleted first, then
        /// the rule itself.
        /// </summary>
        protected override RuleEvaluationReport Evaluate ( IObjectTracker objectSpace,
                                                           IEnumerable<ObjectChangeInfo> changeEvents,
                                                           DependencyCycleInfo transactionInfo )
            {
            if (PlanElement == null || PlanElement.GetTaggedLinearEntity3d(Tag) == null )
                {
                // remove the rule and the actual, since plan element may be deleted.
                // this rule should be stateless otherwise this logic may need revisit.
                if ( PlanElement != null )
                    {
                    foreach (var interval in PlanElement.Intervals)
                        {
                        var entity3d = ((LinearEntity2dInPlan) interval).GetTaggedLinearEntity3d ( Tag );
                        if ( entity3d != null )
                            {
                            objectSpace.MarkForDeletion (entity3d);
                            objectSpace.PersistChanges (entity3d);
                            }
                        }
                    }

                objectSpace.MarkForDeletion(this);
                objectSpace.PersistChanges(this);
                }
            else
                {
                EvaluateTarget( objectSpace);
                }

            return new RuleEvaluationReport ();
            }

        /// <summary>
        /// Yields Changed for the plan element's entity for Tag and for each interval that has one.
        /// Nothing is yielded when PlanElement or its tagged entity is null.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetImpactOnTargets ()
            {
            if ( PlanElement != null && PlanElement.GetTaggedLinearEntity3d(Tag) != null )
                {
                yield return new RuleImpactOnTarget( Bentley.EC.Persistence.ChangeSetElementState.Changed,
                                                    PlanElement.GetTaggedLinearEntity3d(Tag));

                foreach ( LinearEntity2dInPlan interval in PlanElement.Intervals )
                    {
                    // Only an interval with a tagged 3D entity for this Tag is reported.
                    if ( interval.GetTaggedLinearEntity3d(Tag) != null )
                        {
                        yield return new RuleImpactOnTarget( Bentley.EC.Persistence.ChangeSetElementState.Changed,
                                                            interval.GetTaggedLinearEntity3d(Tag));
                        }
                    }
                }
            }
        }
    }
