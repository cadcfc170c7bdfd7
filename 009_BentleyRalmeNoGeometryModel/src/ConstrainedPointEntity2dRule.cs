/*
 * Dependency rule that ties a ConstrainedPointEntity2d to its base LinearEntity2d and, optionally,
 * to a DistanceAlong entry wrapping a parameter. Construction stores the point, adds the mandatory
 * base-element reference, adds the entry when one is given, and registers the rule with the owning
 * rule under a tag. Evaluate reacts to change events: a changed base element remaps the point's
 * distance along from the old geometry to the new one, a changed parameter relocates the point,
 * and the point's validity follows the base element's state. Changed objects are persisted through
 * the object tracker when one is supplied.
 */
using System;
using System.Collections.Generic;

using Bentley.EC.Persistence;
using Bentley.Exceptions;
using Bentley.GeometryNET;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.GeometryModel.EC;

namespace Bentley.RalmeNo.GeometryModel
    {
    internal class ConstrainedPointEntity2dRule : GeometricEntityReferencingRule
        {
        /// <summary>
        /// Entry tags for persistence.
        /// </summary>
        private enum EntryTag
            {
            /// <summary>
            /// Entries are stored and looked up by this numeric tag, so its value has to stay
            /// stable.
            /// </summary>
            DistanceAlong = 1
            }

        /// <summary>
        /// Reference tags for persistence.
        /// </summary>
        private enum ReferenceTag
            {
            /// <summary>
            /// The base element reference is stored and looked up by this numeric tag, so its value
            /// has to stay stable.
            /// </summary>
            ReferencedElement = 1
            }

        /// <summary>
        /// Holds the point this rule drives; filled by the constructors or through ConstrainedPoint
        /// and ConstrainedPointHolder.
        /// </summary>
        private IObjectHolder m_constrainedPointHolder = new ObjectHolder ();

        /// <summary>
        /// OwningRule reads this holder when it has a reference and otherwise falls back to the
        /// second one.
        /// </summary>
        private IObjectHolder m_ownerRuleHolder = new ObjectHolder ();
        private IObjectHolder m_owner2RuleHolder = new ObjectHolder ();

        protected ConstrainedPointEntity2dRule () : base ()
            {
            }

        /// <summary>
        /// Builds an empty rule with no point, reference or entry; these must be filled in before
        /// Evaluate, which reads BaseElement and ConstrainedPoint.
        /// </summary>
        internal static ConstrainedPointEntity2dRule Create ()
            {
            return new ConstrainedPointEntity2dRule ();
            }

        internal ConstrainedPointEntity2dRule (ConstrainedPointEntity2d point, int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement)
            {
            // Registration with owner comes last, once the point and base reference are set.
            m_constrainedPointHolder.ObjectReference = point;
            AddMandatoryReferenceEntity ((UInt32)ReferenceTag.ReferencedElement, baseElement);
            owner.SetConstrainedPointRule(tag, this);
            }

        internal ConstrainedPointEntity2dRule(ConstrainedPointEntity2d point, int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DistanceAlongParameter distAlong)
            {
            m_constrainedPointHolder.ObjectReference = point;
            AddMandatoryReferenceEntity ((UInt32)ReferenceTag.ReferencedElement, baseElement);
            // Only this constructor adds the DistanceAlong entry; rules built by the other
            // constructor have no such entry.
            AddEntry((UInt32)EntryTag.DistanceAlong, new DistanceAlongEntry(distAlong));
            owner.SetConstrainedPointRule(tag, this);
            }

        internal DistanceAlongEntry DistanceAlongEntry
            {
            // Callers check the entry for null before use, since a rule built without distAlong
            // has none.
            get { return (DistanceAlongEntry)base.GetEntry((UInt32)EntryTag.DistanceAlong); }
            }

        internal void ReplaceDistanceParameter (DistanceAlongParameter parameter)
            {
            // Needs the entry to exist; a rule without it cannot have its parameter replaced.
            DistanceAlongEntry.SetParameter (parameter);
            }

        internal LinearEntity2d BaseElement
            {
            get
                {
                return GetReferenceEntity<LinearEntity2d> ((UInt32)ReferenceTag.ReferencedElement);
                }
            set
                {
                // Passes the old and new element, so the reference under the same tag is swapped
                // rather than added.
                ReplaceReferenceEntity ((UInt32)ReferenceTag.ReferencedElement, this.BaseElement, value);
                }
            }
        internal ConstrainedPointEntity2d ConstrainedPoint
            {
            get
                {
                return (ConstrainedPointEntity2d) m_constrainedPointHolder.ObjectReference;
                }
            set
                {
                m_constrainedPointHolder.ObjectReference = value;
                }
            }

        internal IObjectHolder ConstrainedPointHolder
            {
            get
                {
                return m_constrainedPointHolder;
                }
            set
                {
                m_constrainedPointHolder = value;
                }
            }

        internal IObjectHolder OwnerRuleHolder
            {
            get
                {
                return m_ownerRuleHolder;
                }
            set
                {
                m_ownerRuleHolder = value;
                }
            }

        internal IObjectHolder Owner2RuleHolder
            {
            get
                {
                return m_owner2RuleHolder;
                }
            set
                {
                m_owner2RuleHolder = value;
                }
            }

        internal BaseConstrainedPointOwnerRule OwningRule
            {
            get
                {
                if (!m_ownerRuleHolder.IsReferenceDefined)
                    {
                    return m_owner2RuleHolder.ObjectReference as BaseConstrainedPointOwnerRule;
                    }

                return m_ownerRuleHolder.ObjectReference as BaseConstrainedPointOwnerRule;
                }
            }

        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal ()
            {
            // Reports the constrained point, and the distance parameter when the entry exists, as
            // targets in the Deleted state; iteration is lazy, so the entry is checked only when
            // the second item is requested.
            yield return new RuleImpactOnTarget (ChangeSetElementState.Deleted, ConstrainedPoint, false, false);

            if (this.DistanceAlongEntry != null)
                yield return new RuleImpactOnTarget (ChangeSetElementState.Deleted, DistanceAlongEntry.Parameter, false, true);
            }

        /// <summary>
        /// Maps a distance on the previous geometry to the new one using the pairs from
        /// GetDistanceAlongMatches (m_value1 on the old geometry, m_value2 on the new). Segments
        /// between matches alternate: the first, third and so on are scaled by new length over old
        /// length, the second, fourth and so on keep the offset from their start. With pairs
        /// (10,20) and (30,40): old 5 is scaled by 20/10 to 10; old 25 gives 20 + (25 - 10) = 35. A
        /// distance at or past the last match returns -1.
        /// </summary>
        private double GetAdjustedDistanceAlong (LinearElement snapShotGeometry, LinearElement thisGeometry, double currentDistanceAlong)
            {
            System.Collections.Generic.IList<DoubleValuePair> leg = snapShotGeometry.GetDistanceAlongMatches (thisGeometry);

            bool increasingSegment = false;
            double oldDaAtVertex = 0.0;
            double newDaAtVertex = 0.0;
            foreach (DoubleValuePair legPair in leg)
                {
                // Measured before the vertex values move on to this pair, so the offset is
                // relative to the previous match, or to 0 for the first segment.
                double offsetFromPrevVertex = currentDistanceAlong - oldDaAtVertex;
                if (currentDistanceAlong < legPair.m_value1)
                    {
                    if (increasingSegment)
                        {
                        double newDistanceAlong = newDaAtVertex + offsetFromPrevVertex;
                        return newDistanceAlong;
                        }
                    else
                        {
                        double distanceRatio = (legPair.m_value2 - newDaAtVertex) / (legPair.m_value1 - oldDaAtVertex);
                        double newDistanceAlong = newDaAtVertex + distanceRatio * offsetFromPrevVertex;
                        return newDistanceAlong;
                        }
                    }
                oldDaAtVertex = legPair.m_value1;
                newDaAtVertex = legPair.m_value2;

                increasingSegment = !increasingSegment;
                }

            return -1.0;
            }

        /// <summary>
        /// Acts on the first matching change event only: a base-element change with a
        /// LinearEntity2d snapshot, or an application-data change of the parameter, handles the
        /// point and returns at once, so later events are not examined. Events that match neither
        /// fall through to the validity check below.
        /// </summary>
        protected override RuleEvaluationReport Evaluate (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo)
            {
            if (this.BaseElement.State == State.Valid)
                {
                foreach (ObjectChangeInfo info in changeEvents)
                    {
                    if (info.CLRObject == this.BaseElement)
                        {
                        // If target geometry had changed - adjust the distance along and re-locate the target center
                        if (info.PreviousStateSnapshot != null &&
                             info.PreviousStateSnapshot is ECLinearEntity2dBinder.SnapShot)
                            {
                            // Starts from the point's current DistanceAlong; a result of 0 or the
                            // -1 returned past the last match leaves the distance untouched,
                            // though the method still returns Accepted.
                            double adjustedDistance = GetAdjustedDistanceAlong ((info.PreviousStateSnapshot as ECLinearEntity2dBinder.SnapShot).Geometry, this.BaseElement.Geometry, ConstrainedPoint.DistanceAlong);
                            if (adjustedDistance > 0.0)
                                {
                                // The DistanceAlong setter writes both the entry and the cached
                                // value, so the parameter is persisted along with the point.
                                ConstrainedPoint.DistanceAlong = adjustedDistance;
                                if (objectSpace != null)
                                    {
                                    if (this.DistanceAlongEntry != null)
                                        {
                                        objectSpace.PersistChanges (this.DistanceAlongEntry.Parameter);
                                        }
                                    objectSpace.PersistChanges (ConstrainedPoint);
                                    }
                                }
                            return new RuleEvaluationReport (RuleProcessingStatus.Accepted);
                            }
                        }
                    else if (this.DistanceAlongEntry != null && (info.CLRObject == this.DistanceAlongEntry.Parameter))
                        {
                        // Only application-data changes move the point;
                        // RelocateXYFromDistanceAlong gets setDistance false because the value
                        // already came from this entry.
                        if (info.IsOnApplicationData)
                            {
                            // If distance along has changes, just relocate the center
                            ConstrainedPoint.RelocateXYFromDistanceAlong (DistanceAlongEntry.Value, false);
                            if (objectSpace != null)
                                {
                                objectSpace.PersistChanges (ConstrainedPoint);
                                }
                            return new RuleEvaluationReport (RuleProcessingStatus.Accepted);
                            }
                        }
                    }
                // The point is revalidated only when its last projection succeeded; a failed
                // projection leaves PreviousDistanceAlong as NaN and the point stays invalid.
                if (ConstrainedPoint.State != State.Valid && !Double.IsNaN (ConstrainedPoint.PreviousDistanceAlong))
                    {
                    ConstrainedPoint.State = State.Valid;
                    if (objectSpace != null)
                        {
                        objectSpace.PersistChanges (ConstrainedPoint);
                        }
                    }
                }
            else
                {
                // An invalid base element makes the point invalid as well, and that state is
                // persisted.
                ConstrainedPoint.State = State.Invalid;
                if (objectSpace != null)
                    {
                    objectSpace.PersistChanges (ConstrainedPoint);
                    }
                }
            return new RuleEvaluationReport (RuleProcessingStatus.Accepted);
            }

        protected override void CheckIntegrity (ModelIntegrityReport report)
            {
            // Only a missing base element is reported.
            if (this.BaseElement == null)
                report.AddLog (true, this, " : Missing ReferencedElement.");
            }

        protected override bool IsEntryActive (Entry entry)
            {
            return false;
            }
        }
    }
