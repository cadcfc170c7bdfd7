/*
 * Defines a civil cell: a geometric component that embeds internal entities and their rules. It
 * reaches outside geometry through external and optional references, and keeps a shadow for each
 * linear plan reference, so embedded rules can be re-pointed by swapping a shadow's master instead
 * of editing every rule. CreateContext gathers references and runs a dependency analysis on each
 * change, then calls Create. Create embeds internals first, then links references and builds
 * shadows, and finally switches embedded rules to those shadows. CopyContext places a copy of a
 * cell: the caller answers each source reference with a context entity, Setup deep-copies and
 * re-points, and Evaluate feeds in placement points. The cell is also a model rule that drops
 * itself when a referenced entity is deleted.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects.Instance;
using System.Linq;
using BCML=Bentley.RalmeNo.Objects.ModelIntegrityReport;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.ContentManagementModel;
using static Bentley.RalmeNo.GeometryModel.DependencyAnalyzer;
using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.TMGraphicalFiltersModel;
using Bentley.EC.Persistence;

using System.Diagnostics;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.Geometry.ScalableMesh;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Class that implements a Civil Cell
    /// </summary>
    public class CivilCell : GeometricComponent, IModelRule
        {
        #region Copy Context
        /// <summary>
        /// Holds the state of one copy of a civil cell into a target object space. The caller steps
        /// through the source references with the Select methods and records one context entity per
        /// reference through AddInContextExternalRefList. It then calls Setup once, and Evaluate
        /// for each placement point. m_copyConnector and m_copiedObjects are null until Setup runs,
        /// so GetCopy, TargetCivilCell, GetSourceCopyPairs and the clipping members fail before
        /// Setup. Evaluate checks for this and returns early.
        /// </summary>
        public class CopyContext
            {
            /// <summary>
            /// Result of GetReferenceLocateStatus. Every value other than Success names the first
            /// check that rejected the candidate entity.
            /// </summary>
            public enum ReferenceLocateStatus
                {
                Success,
                IntervalNotAllowed,
                ElementAlreadySelected,
                NoActive3d,
                ReadOnlyNotAllowed,
                Error,
                }

            #region Reference Element list custom class
            /// <summary>
            /// Snapshot of the source cell's external references, in the order GetExternalEntities
            /// yields them, plus a lookup from each external linear plan entity to the shadow that
            /// stands for it inside the cell. Positions in this list are the positions used to pair
            /// each source reference with the context entity chosen for it.
            /// </summary>
            private class ReferenceList : IEnumerable<GeometricEntity>
                {
                private List<GeometricEntity> m_innerList;
                private List<GeometricEntity> m_shadowList;
                /// <summary>
                /// Keyed by each shadow's effective entity, that is the external entity it shadows,
                /// so a source reference can find its shadow directly.
                /// </summary>
                private Dictionary<GeometricEntity, GeometricEntity> m_shadowOfMap;
                public ReferenceList(CivilCell civilCell)
                    {
                    // Taken once in the constructor; references added to the cell later are not
                    // seen by this list.
                    m_innerList = new List<GeometricEntity>(civilCell.GetExternalEntities());
                    m_shadowList = new List<GeometricEntity>(civilCell.GetShadowEntities());
                    m_shadowOfMap = new Dictionary<GeometricEntity, GeometricEntity>();
                    // Only plan shadows enter the lookup. Dictionary.Add throws if two shadows
                    // share one effective entity.
                    foreach (var entity in m_shadowList)
                        {
                        LinearEntity2dInPlanShadow shadow = entity as LinearEntity2dInPlanShadow;
                        if (shadow != null)
                            m_shadowOfMap.Add(shadow.GetEffective(), shadow);
                        }
                    }
                /// <summary>
                /// Returns null when the entity has no plan shadow, for example an external point
                /// entity, because TryGetValue leaves the out value at its default.
                /// </summary>
                public GeometricEntity GetShadowOf(GeometricEntity entity)
                    {
                    GeometricEntity shadow ;
                    m_shadowOfMap.TryGetValue(entity, out shadow);
                    return shadow;
                    }

                /// <summary>
                /// Lazily yields the stored references in source order; shadows are never part of
                /// the enumeration.
                /// </summary>
                public IEnumerable<GeometricEntity> GetEntities()
                    {
                    foreach (var entity in m_innerList)
                        {
                        yield return entity;
                        }
                    // BIM Persistence has no instance enumeration based on class so do not iterate on shadow entities
                    }
                public int IndexOf(GeometricEntity item)
                    {
                    // BIM Persistence has no instance enumeration based on class so do not return elements on shadow entities
                    return m_innerList.IndexOf(item);
                    }
                public GeometricEntity GetEntityAt(int index)
                    {
                    return m_innerList[index];
                    }
                public int Count
                    {
                    get { return m_innerList.Count; }
                    }

                /// <summary>
                /// Returns a new array, so later changes to the snapshot do not reach the caller's
                /// copy.
                /// </summary>
                public GeometricEntity[] ToArray()
                    {
                    return m_innerList.ToArray();
                    }
                #region IEnumerable<GeometricEntity> Members

                IEnumerator<GeometricEntity> IEnumerable<GeometricEntity>.GetEnumerator()
                    {
                    return m_innerList.GetEnumerator();
                    }

                #endregion

                #region IEnumerable Members

                System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
                    {
                    return m_innerList.GetEnumerator();
                    }

                #endregion
                }
            #endregion

            #region LinearEntity2dInPlan Analyser
            /// <summary>
            /// Finds the first intersection of two linear elements, the side from which they cross,
            /// and whether the crossing lies near either end of each element. Callers build it
            /// twice for each pair of references, once on source geometry and once on context
            /// geometry, and compare the two results to decide whether the context element runs the
            /// other way.
            /// </summary>
            private class IntersectionAnalizer
                {
                public enum PositionOnElement
                    {
                    In,
                    NearStart,
                    NearEnd,
                    }
                /// <summary>
                /// Used twice: as the extension applied to open elements that do not meet, and as
                /// the band at each end that counts as near. A crossing in the first or last 20
                /// percent of an element is NearStart or NearEnd.
                /// </summary>
                private const double EndProximityPercentage = 0.20;
                /// <summary>
                /// When no intersection is found the public fields keep their defaults:
                /// CrossProductSign 0, both positions In (the first enum value) and
                /// IntersectionExist false. Code that reads the positions without checking
                /// IntersectionExist therefore sees In.
                /// </summary>
                public int CrossProductSign;
                public PositionOnElement PositionOnElement1;
                public PositionOnElement PositionOnElement2;
                public bool IntersectionExist = false;

                /// <summary>
                /// Sign of the 2D cross product of the two tangents at the crossing: +1 when the
                /// second tangent turns counterclockwise from the first, -1 when clockwise, 0 when
                /// parallel. Example: tangents (1,0) and (0,1) give 1*1 - 0*0 = 1; if the second is
                /// drawn the other way, (0,-1), the result is -1.
                /// </summary>
                private static int GetCrossProductSign(LinearPoint pointOn1, LinearPoint pointOn2)
                    {
                    return Math.Sign(BCMath.CrossProduct2d(pointOn1.TangentVector.X, pointOn1.TangentVector.Y, pointOn2.TangentVector.X, pointOn2.TangentVector.Y));
                    }
                public IntersectionAnalizer(LinearElement element1, LinearElement element2)
                    {
                    // A null element leaves the analyzer in its no-intersection state instead of
                    // throwing.
                    if (element1 == null || element2 == null)
                        return;

                    var intersections = element1.Intersect(element2);

                    // Elements that only nearly meet, such as two lines whose ends stop short of
                    // each other, are retried. Each open element is extended at both ends by 20
                    // percent of its own length; closed elements have no free ends and are only
                    // cloned. The stored elements are not changed by this retry.
                    if (intersections.Count == 0)
                        {

                        var extended1 = element1.IsClosed ? element1.Clone() :
                                        element1.ExtendBeginByLineOrTrim(element1.Length * IntersectionAnalizer.EndProximityPercentage)
                                                .ExtendEndByLineOrTrim(element1.Length * IntersectionAnalizer.EndProximityPercentage);

                        var extended2 = element2.IsClosed ? element2.Clone() :
                                        element2.ExtendBeginByLineOrTrim(element2.Length * IntersectionAnalizer.EndProximityPercentage)
                                                .ExtendEndByLineOrTrim(element2.Length * IntersectionAnalizer.EndProximityPercentage);

                        intersections = extended1.Intersect(extended2);
                        }

                    if (intersections.Count > 0)
                        {
                        // Only the first intersection is used, even when the elements cross
                        // several times.
                        var intersection = intersections.Item(0);
                        CrossProductSign = GetCrossProductSign(intersection.PointOn1, intersection.PointOn2);
                        // Positions are fractions of the length of the element the intersection
                        // point lies on, which after the retry is the extended element. Example:
                        // on an element of length 100, a crossing at 15 gives 0.15 and NearStart,
                        // at 85 gives 0.85 and NearEnd, and at 50 gives In.
                        double prop1 = intersection.PointOn1.DistanceAlong / intersection.PointOn1.LinearElement.Length;
                        double prop2 = intersection.PointOn2.DistanceAlong / intersection.PointOn2.LinearElement.Length;
                        PositionOnElement1 = prop1 < IntersectionAnalizer.EndProximityPercentage ? PositionOnElement.NearStart :
                                             prop1 > (1 - IntersectionAnalizer.EndProximityPercentage) ? PositionOnElement.NearEnd : PositionOnElement.In;
                        PositionOnElement2 = prop2 < IntersectionAnalizer.EndProximityPercentage ? PositionOnElement.NearStart :
                                             prop2 > (1 - IntersectionAnalizer.EndProximityPercentage) ? PositionOnElement.NearEnd : PositionOnElement.In;
                        IntersectionExist = true;
                        }
                    }
                }
            #endregion
            #region Element Entry Class
            /// <summary>
            /// Pairs the shadow of a source external reference with the context entity chosen for
            /// it, and tracks whether that context entity must be treated as reversed so that it
            /// runs the same way as the source. Entries whose geometry crosses are linked through
            /// m_intersectedElement, forming the graph along which ReverseAll spreads a flip.
            /// </summary>
            private class ElementEntry
                {
                private bool m_reversed = false;
                /// <summary>
                /// Set on every entry flipped by ReverseAll, so that CheckEnds on another member of
                /// the same connected group does not flip the group a second time.
                /// </summary>
                private bool m_reversedForEndMatch = false;
                private List<ElementEntry> m_intersectedElement = new List<ElementEntry>();
                private LinearEntity2dInPlan m_sourceEntity;
                private LinearEntity2dInPlan m_contextEntity;

                public ElementEntry(LinearEntity2dInPlan sourceEntity, LinearEntity2dInPlan contextEntity)
                    {
                    m_sourceEntity = sourceEntity;
                    m_contextEntity = contextEntity;
                    }
                /// <summary>
                /// Gives the context geometry as it would look after the pending reversal. When
                /// flagged, a clone is reversed, not the entity's base geometry, so the analyses
                /// can test both orientations without touching the model.
                /// </summary>
                public LinearElement ContextGeometry
                    {
                    get
	                    {
                        if (m_reversed)
                            {
                            var reversedElement = m_contextEntity.BaseGeometry.Clone();
                            (reversedElement as IReversible).Reverse();
                            return reversedElement;
                            }
                        return m_contextEntity.BaseGeometry;
	                    }
                    }
                public LinearElement SourceGeometry
                    {
                    get { return m_sourceEntity.BaseGeometry; }
                    }
                /// <summary>
                /// Toggles the flag, so two calls cancel each other.
                /// </summary>
                public void Reverse()
                    {
                    m_reversed = !m_reversed;
                    }
                public void AddIntersected(ElementEntry entry)
                    {
                    m_intersectedElement.Add(entry);
                    }
                public LinearEntity2dInPlan SourceEntity
                    {
                    get { return m_sourceEntity; }
                    }
                public LinearEntity2dInPlan ContextEntity
                    {
                    get { return m_contextEntity; }
                    }
                /// <summary>
                /// An entry counts as processed once it is linked to any other entry;
                /// AutoReverseReferences then no longer flips it on a crossing-side mismatch.
                /// </summary>
                public bool IsProcessed
                    {
                    get { return m_intersectedElement.Count > 0; }
                    }
                /// <summary>
                /// Flips this entry and, depth first, every entry reachable through the
                /// intersection links. The visited list stops the walk when the links form a cycle,
                /// such as three references crossing in a triangle, which would otherwise recurse
                /// without end.
                /// </summary>
                private void ReverseAll(List<ElementEntry> allreeadyReversed)
                    {
                    if (allreeadyReversed.Contains(this))
                        return;
                    m_reversed = !m_reversed;
                    // This are required for process the circular entry case
                    m_reversedForEndMatch = true;
                    allreeadyReversed.Add(this);
                    foreach (var entry in m_intersectedElement)
                        {
                        entry.ReverseAll(allreeadyReversed);
                        }
                    }
                private void ReverseAll()
                    {
                    var allreeadyReversed = new List<ElementEntry>();
                    this.ReverseAll(allreeadyReversed);
                    }
                /// <summary>
                /// True when this entry or any direct neighbour was already flipped by a
                /// ReverseAll; neighbours further away are not checked.
                /// </summary>
                private bool IsAlreadyReversedForEndMatch
                    {
                    get
                        {
                        if (m_reversedForEndMatch)
                            return true;
                        foreach (var entry in m_intersectedElement)
                            {
                            if (entry.m_reversedForEndMatch)
                                return true;
                            }
                        return false;
                        }
                    }
                public void CheckEnds()
                    {
                    //
                    // This method should be called after all intersection are recorded         
                    // Process elements that are connected by ends so the circuit continuity is preserved    
                    // If all interval being analized are already reversed do not process this element
                    // This are required for process the circular entry case
                    //   
                    if (IsAlreadyReversedForEndMatch)
                        return;

                    // For each neighbour, compare where the crossing lies on this element in the
                    // source and in the context. When both are at an end but at opposite ends,
                    // e.g. NearStart in the source and NearEnd in the context, the whole connected
                    // group is flipped once and the method stops. The context side uses
                    // ContextGeometry, so a reversal already pending is taken into account.
                    // Neighbours whose elements do not intersect report In and never trigger a
                    // flip.
                    foreach (var itentry in m_intersectedElement)
                        {
                        var intAnalyzer1= new IntersectionAnalizer(this.SourceGeometry, itentry.SourceGeometry);
                        var intAnalyzer2= new IntersectionAnalizer(this.ContextGeometry, itentry.ContextGeometry);
                        if (intAnalyzer1.PositionOnElement1 != IntersectionAnalizer.PositionOnElement.In &&
                            intAnalyzer2.PositionOnElement1 != IntersectionAnalizer.PositionOnElement.In &&
                            intAnalyzer1.PositionOnElement1 != intAnalyzer2.PositionOnElement1)
                            {
                            this.ReverseAll();
                            return;
                            }
                        }
                    }
                public bool IsReversed { get { return m_reversed; } }
                
                }

            #endregion

            private ReferenceList m_sourceExternalRefList;
            private CivilCell m_sourceElement;
            private List<GeometricEntity> m_sourceOptionalExternalRefList;
            /// <summary>
            /// Context entities chosen for the source references, in source order: position i
            /// answers source reference i.
            /// </summary>
            private List<GeometricEntity> m_contextExternalRefList;
            /// <summary>
            /// Context entities for optional references, matched to m_sourceOptionalExternalRefList
            /// by position; a null entry, or a missing position, leaves that optional reference
            /// unanswered.
            /// </summary>
            private List<GeometricEntity> m_contextOptionalExternalReferenceList;
            /// <summary>
            /// Built by Setup: source external or optional reference to the context entity that
            /// stands in for it.
            /// </summary>
            private ContextMapping m_sourceToContextExternalReferencesMap;
            /// <summary>
            /// Built by Setup: context linear entity to the copied shadow that now refers to it,
            /// used to push each shadow's reversed status.
            /// </summary>
            private ContextMapping m_contextExternalReferencesToShadowMap;
            private CopyConnector m_copyConnector;
            /// <summary>
            /// Objects produced by the deep copy in Setup. Setup and Evaluate both test it for null
            /// to tell whether the copy already exists.
            /// </summary>
            private ICollection<object> m_copiedObjects;
            private IObjectSpace m_sourceObjectSpace;
            private IObjectSpace m_targetObjectSpace;
            private GeometricModel m_model;            
            /// <summary>
            /// Context linear entities whose direction is reversed relative to the source;
            /// membership is what OrientExternalEntitiesInContextAndTouch writes to each copied
            /// shadow.
            /// </summary>
            private ArrayList m_reverseTable;
            /// <summary>
            /// Source reference currently being answered; moved by the Select methods and read by
            /// the hint and locate checks.
            /// </summary>
            private GeometricEntity m_currentEntity;

            /// <summary>
            /// Checks whether targetElement may answer the source reference currently selected.
            /// Checks run in order and the first failure wins. An interval of another linear entity
            /// is refused first, then an entity already chosen. Only when the current source
            /// reference is a linear plan entity are the conditions carried by its shadow applied.
            /// </summary>
            public ReferenceLocateStatus GetReferenceLocateStatus(GeometricEntity targetElement, bool readOnlyEelement)
                {
                LinearEntity2dInPlan intervalEntity = targetElement as LinearEntity2dInPlan;
                if (intervalEntity != null && intervalEntity.BaseLinearEntity2d != null)
                    return ReferenceLocateStatus.IntervalNotAllowed;

                if (ExistInContextExternalRefList(targetElement))
                    return ReferenceLocateStatus.ElementAlreadySelected;

                LinearEntity2dInPlan currentEntity = m_currentEntity as LinearEntity2dInPlan;
                if (currentEntity != null)
                    {
                    // Check if currentEntity has shadow.
                    // If it has shadow, the entity was already selected and is in TargetEntity-ExteralrefList
                    // Condition on external reference
                    var sourceShadowEntity = m_sourceExternalRefList.GetShadowOf(currentEntity) as LinearEntity2dInPlanShadow;
                    // A linear plan source reference without a plan shadow in the snapshot cannot
                    // be checked further and is reported as Error.
                    if (sourceShadowEntity == null)
                        return ReferenceLocateStatus.Error;
                    // Only referencing rules embedded in the source cell count. If such a rule
                    // needs 3D geometry from the shadow, the candidate must be a linear plan
                    // entity with an active 3D entity; a point or a line without 3D gets
                    // NoActive3d.
                    foreach (GeometricEntityReferencingRule geometricEntityReferencingRule in sourceShadowEntity.GetRuleReferences<GeometricEntityReferencingRule>())
                        {
                        if (m_sourceElement.EmbedsRule(geometricEntityReferencingRule))
                            {
                            if (geometricEntityReferencingRule.Requires3dGeometry(sourceShadowEntity))
                                {
                                if (intervalEntity == null || intervalEntity.ActiveLinearEntity3d == null)
                                    {
                                    return ReferenceLocateStatus.NoActive3d;
                                    }
                                }
                            }
                        }

                    // Condition on optional external reference
                    bool found = false;
                    // With readOnlyEelement set, the candidate is refused when the current source
                    // reference has an interval owned by the source cell itself.
                    if (readOnlyEelement)
                        {
                        foreach (var interval in currentEntity.Intervals)
                            {
                            if (interval.ParentComponent == m_sourceElement)
                                {
                                found = true;
                                break;
                                }
                            }
                        if (found)
                            {
                            return ReferenceLocateStatus.ReadOnlyNotAllowed;
                            }
                        }
                    }

                return ReferenceLocateStatus.Success;
                }

            #region Construction
            /// <summary>
            /// Captures the source cell's reference lists at construction time, creates the target
            /// geometric model in the target space when it does not exist yet, and starts with
            /// empty context lists.
            /// </summary>
            public CopyContext(IObjectSpace sourceObjectSpace, IObjectSpace targetObjectSpace, CivilCell sourceCivilCell)
                {
                m_sourceObjectSpace = sourceObjectSpace;
                m_targetObjectSpace = targetObjectSpace;
                m_sourceExternalRefList = new ReferenceList(sourceCivilCell);
                m_sourceElement = sourceCivilCell;
                m_model = GeometricModel.GetGeometricModelAndCreateIfDontExist(m_targetObjectSpace);
                m_sourceOptionalExternalRefList = new List<GeometricEntity>(sourceCivilCell.GetOptionalExternalEntities());
                m_contextOptionalExternalReferenceList = new List<GeometricEntity>();
                m_contextExternalRefList = new List<GeometricEntity>();
                // Only a capacity hint; the reverse table starts empty.
                m_reverseTable = new ArrayList(m_sourceExternalRefList.Count);
                }
            #endregion
            #region Result checking
            /// <summary>
            /// Compares only the counts of embedded elements and embedded rules of the source cell
            /// and its copy, not their content; needs Setup to have produced the target cell.
            /// </summary>
            public bool CheckCopy()
                {
                return m_sourceElement.CompareToCopy(this.TargetCivilCell);
                }

            #endregion

            #region ExternalRef List
            public IEnumerable<GeometricEntity> ContextExternalReferences
                {
                get { return m_contextExternalRefList.AsReadOnly(); }
                }
            public IEnumerable<GeometricEntity> ContextOptionalExternalReferences
                {
                get { return m_contextOptionalExternalReferenceList.AsReadOnly(); }
                }
            #endregion

            #region ReverseTable
            /// <summary>
            /// The reverse table is a plain ArrayList. SetReversed appends without checking for
            /// duplicates and SetNotReversed removes only the first occurrence, so an entity marked
            /// twice needs two SetNotReversed calls to clear it.
            /// </summary>
            public bool IsReversed(LinearEntity2dInPlan entity)
                {
                return m_reverseTable.Contains(entity);
                }
            public void SetReversed(LinearEntity2dInPlan entity)
                {
                m_reverseTable.Add(entity);
                }
            public void SetNotReversed(LinearEntity2dInPlan entity)
                {
                m_reverseTable.Remove(entity);
                }
            #endregion
            public GeometricEntity CurrentEntity
                {
                get { return m_currentEntity ; }
                }
            /// <summary>
            /// Toggles membership. An entity already marked through SetReversed and also found
            /// reversed by AutoReverseReferences therefore ends up unmarked.
            /// </summary>
            private void AddToReverseTable(LinearEntity2d element)
                {
                if (!m_reverseTable.Contains(element))
                    {
                    m_reverseTable.Add(element);
                    }
                else
                    {
                    m_reverseTable.Remove(element);
                    }
                }
            /// <summary>
            /// Passes the placement point to every copied object that implements
            /// IIntersectionSelectorPointRule; CivilCell.NeedsADataPoint reports whether any such
            /// rule is embedded.
            /// </summary>
            private void SetIntersectionSelectorPoints(Bentley.GeometryNET.DPoint3d selectionPoint)
                {
                foreach (var eachCopiedObject in m_copiedObjects)
                    {
                    IIntersectionSelectorPointRule pointRule = eachCopiedObject as IIntersectionSelectorPointRule;
                    if (pointRule != null)
                        pointRule.SetIntersectionSelectorPoint(selectionPoint);
                    }
                }
            /// <summary>
            /// For each source reference in the mapping, a linear plan reference looks up its
            /// context entity and then the copied shadow that now refers to it. The method sets
            /// that shadow's reversed status from the reverse table, touches it and persists it.
            /// Any other reference whose context equivalent is a 2D point entity has that context
            /// point touched and persisted. References without a copied shadow are skipped.
            /// </summary>
            private void OrientExternalEntitiesInContextAndTouch()
                {
                foreach (var entity in m_sourceToContextExternalReferencesMap.GetSourceEntityList())
                    {
                    LinearEntity2dInPlan source2dInPlan = entity as LinearEntity2dInPlan;
                    if (source2dInPlan != null)
                        {
                        LinearEntity2dInPlan context2dInPlan = m_sourceToContextExternalReferencesMap.GetEquivalent(source2dInPlan) as LinearEntity2dInPlan;
                        LinearEntity2dInPlanShadow contextShadow = m_contextExternalReferencesToShadowMap.GetEquivalent(context2dInPlan) as LinearEntity2dInPlanShadow;
                        if (contextShadow != null)
                            {
                            // Membership is tested against the context entity, which is what
                            // AutoReverseReferences stores, not against the source reference.
                            contextShadow.SetReversedStatus(m_reverseTable.Contains(context2dInPlan));
                            contextShadow.Touch();
                            m_targetObjectSpace.PersistChanges(contextShadow);
                            }
                        }
                    else
                        {
                        PointEntity2d source2dPointEntity = m_sourceToContextExternalReferencesMap.GetEquivalent(entity) as PointEntity2d;
                        if (source2dPointEntity != null)
                            {
                            source2dPointEntity.Touch();
                            m_targetObjectSpace.PersistChanges(source2dPointEntity);
                            }
                        }
                    }
                }
            /// <summary>
            /// Yields only pairs where both the source object and its copy are geometric entities,
            /// leaving copied rules and other objects out. Needs the connector created by Setup.
            /// </summary>
            public IEnumerable<KeyValuePair<GeometricEntity, GeometricEntity>> GetSourceCopyPairs()
                {
                foreach (KeyValuePair<object, object> pair in m_copyConnector.SourceCopyPairs)
                    {
                    GeometricEntity sourceGeometric = pair.Key as GeometricEntity;
                    GeometricEntity copyGeometric = pair.Value as GeometricEntity;
                    if (sourceGeometric != null && copyGeometric != null)
                        yield return new KeyValuePair<GeometricEntity, GeometricEntity>(sourceGeometric, copyGeometric);
                    }
                }

            #region Commands
            /// <summary>
            /// External reference discarding and acceptance is been control on inner working
            /// This methos only give information about curret element
            /// </summary>
            /// <returns></returns>
            public string GetCommandHint()
                {
                // Example: with three source references and one already answered, the counter is
                // (2/3), and for a reference named Edge the hint becomes Edge (2/3). With a single
                // source reference the counter is empty and only the name, possibly empty, is
                // returned.
                string name = m_sourceElement.GetExternalReferenceName(m_currentEntity);
                string counter = m_sourceExternalRefList.Count > 1 ? " (" + (m_contextExternalRefList.Count + 1) + "/" + m_sourceExternalRefList.Count + ")" : string.Empty;
                if (!string.IsNullOrEmpty(name))
                    counter = name + counter;
                return counter;
                }

            /// <summary>
            /// Create a map between source and context external reference.
            /// The mapping only includes element 
            /// </summary>
            /// <returns></returns>
            private ContextMapping CreateMappingBetweenSourceAndContextExternalReferences()
                {
                // Recreate the mapping in register mode
                var sourceToContextExternalReferences = new ContextMapping();
                // Pairs source and context references by position. Every source reference needs an
                // answer, so the context list must be at least as long as the source list or the
                // indexer throws. Optional references are paired only when the context list
                // reaches that position and holds a non-null entity. Unanswered optionals stay out
                // of the map, so GetCopiedObjectList keeps their rules in the copy.
                for (int i = 0; i < m_sourceExternalRefList.Count; i++)
                    {
                    sourceToContextExternalReferences.Add(m_sourceExternalRefList.GetEntityAt(i), m_contextExternalRefList[i]);
                    }
                // Add also the optional
                for (int i = 0; i < m_sourceOptionalExternalRefList.Count; i++)
                    {
                    if (m_contextOptionalExternalReferenceList.Count > i)
                        {
                        var contextoptExRef = m_contextOptionalExternalReferenceList[i];
                        if (contextoptExRef != null)
                            sourceToContextExternalReferences.Add(m_sourceOptionalExternalRefList[i], m_contextOptionalExternalReferenceList[i]);
                        }
                    }
                return sourceToContextExternalReferences;
                }
            /// <summary>
            /// Add external reference to the list of context external references
            /// </summary>
            /// <remarks>This is call from the private visitor</remarks>
            public void AddInContextExternalRefList(GeometricEntity entity)
                {
                // No duplicate check here; callers test with ExistInContextExternalRefList, and
                // GetReferenceLocateStatus refuses an entity already in the list.
                m_contextExternalRefList.Add(entity);
                }
            /// <summary>
            /// Check if the entity is in the list of context external references
            /// </summary>
            /// <remarks>This is call from the private visitor</remarks>
            public bool ExistInContextExternalRefList(GeometricEntity entity)
                {
                return m_contextExternalRefList.Contains(entity);
                }
            /// <summary>
            /// Add optional reference to the list of context external references
            /// </summary>
            /// <remarks>This is call from the private visitor</remarks>
            public void AddInContextOptionalExternalRefList(GeometricEntity entity)
                {
                m_contextOptionalExternalReferenceList.Add(entity);
                }

            /// <summary>
            /// Check if the entity is in the list of context optional references
            /// </summary>
            /// <remarks>This is call from the private visitor</remarks>
            public bool ExistInContextOptionalExternalRefList(GeometricEntity entity)
                {
                return m_contextOptionalExternalReferenceList.Contains(entity);
                }
            public int SourceExternalRefListCount
                {
                get { return m_sourceExternalRefList.Count; }
                }
            public int ContextExternalRefListCount
                {
                get { return m_contextExternalRefList.Count; }
                }
            public int SourceOptionalExternalRefListCount
                {
                get { return m_sourceOptionalExternalRefList.Count; }
                }
            public int ContextOptionalExternalRefListCount
                {
                get { return m_contextOptionalExternalReferenceList.Count; }
                }
            public void SelectNextExternalElement()
                {
                // Starts at index 0 when nothing is selected and stays on the last reference
                // instead of running past the end. Example: with three references and index 2
                // selected, the index stays 2. An empty source list gives index -1 and GetEntityAt
                // throws.
                int index = m_currentEntity != null ? m_sourceExternalRefList.IndexOf(m_currentEntity) : -1;
                index = index < m_sourceExternalRefList.Count - 1 ? index + 1 : index;
                m_currentEntity = m_sourceExternalRefList.GetEntityAt(index);
                }
            public void SelectFirstSourceOptionalExternalElement()
                {
                // Throws when the source cell has no optional references.
                m_currentEntity = m_sourceOptionalExternalRefList[0];
                }
            /// <summary>
            /// Delete the last selected external element in context external reference list
            /// </summary>
            public void SelectPreviousExternalElement()
                {
                // Needs at least one recorded context entity. Each source position holds one
                // answer, so after the removal the list length equals the position of the source
                // reference that lost its answer. Example: with answers for references 0 and 1,
                // removing the last leaves one, and source reference 1 is selected again.
                m_contextExternalRefList.Remove(m_contextExternalRefList[m_contextExternalRefList.Count - 1]);
                // The list will get automatically one item shorter which will cause the index value is decreased by one.
                int index = m_contextExternalRefList.Count > 0 ? m_contextExternalRefList.Count : 0;
                m_currentEntity = m_sourceExternalRefList.GetEntityAt(index);
                }
            public void SelectNextOptionalExternalElement()
                {
                // A current entity that is not in the optional list gives IndexOf -1 and selects
                // the first optional; stepping past the last optional throws.
                m_currentEntity = m_sourceOptionalExternalRefList[m_sourceOptionalExternalRefList.IndexOf(m_currentEntity) + 1] ;
                }
            public void GetNextOptionalReferenceMessages(out string name, out string counterString)
                {
                // The name is the relation name of the current optional reference, empty when it
                // is not one. The counter compares answered optionals with all source optionals,
                // and it stays empty when the source has at most one external reference.
                name = m_sourceElement.GetOptionalExternalReferenceName(m_currentEntity);
                counterString = m_sourceExternalRefList.Count > 1 ? " (" + (m_contextOptionalExternalReferenceList.Count + 1) + "/" + m_sourceOptionalExternalRefList.Count + ")" : string.Empty;
                }

            #endregion
            /// <summary>
            /// Decides which context linear references must be reversed so that, where references
            /// cross, they cross the same way as their source counterparts. Entries are built only
            /// for linear plan references that have a shadow, pairing the source shadow with the
            /// context entity at the same source index. Every pair of entries is compared and pairs
            /// that intersect in both source and context are linked. CheckEnds then handles
            /// references joined near their ends, and every flipped entry is finally toggled in the
            /// reverse table.
            /// </summary>
            private void AutoReverseReferences()
                {
                List<ElementEntry> elementEntries = new List<ElementEntry>();
                for (int i = 0; i < m_sourceExternalRefList.Count; i++)
                    {
                    LinearEntity2dInPlan source2dInPlan = m_sourceExternalRefList.GetEntityAt(i) as LinearEntity2dInPlan;
                    if (source2dInPlan != null)
                        {
                        LinearEntity2dInPlan sourceShadow2dInPlan = m_sourceExternalRefList.GetShadowOf(source2dInPlan) as LinearEntity2dInPlan;
                        if (sourceShadow2dInPlan != null)
                            {
                            // The context entity is taken at the source position i, not at the
                            // entry position, because skipped references would otherwise shift the
                            // pairing.
                            elementEntries.Add(new ElementEntry(sourceShadow2dInPlan, m_contextExternalRefList[i] as LinearEntity2dInPlan));
                            }
                        }
                    }
                for (int i = 0; i < elementEntries.Count - 1; i++)
                    {
                    for (int j = i + 1; j < elementEntries.Count; j++)
                        {
                        IntersectionAnalizer sourceAnalizer = new IntersectionAnalizer(elementEntries[i].SourceGeometry, elementEntries[j].SourceGeometry);
                        IntersectionAnalizer contextAnalizer = new IntersectionAnalizer(elementEntries[i].ContextGeometry, elementEntries[j].ContextGeometry);
                        if (sourceAnalizer.IntersectionExist && contextAnalizer.IntersectionExist)
                            {
                            // Example: in the source, the tangents of i and j are (1,0) and (0,1),
                            // giving sign +1; if j was drawn the other way in the context, (0,-1),
                            // the sign is -1 and j is flipped. The IsProcessed test keeps an entry
                            // already linked to an earlier neighbour from being flipped again by a
                            // later one, so the first crossing found decides its orientation.
                            if (sourceAnalizer.CrossProductSign != contextAnalizer.CrossProductSign &&
                                !elementEntries[j].IsProcessed)
                                elementEntries[j].Reverse();
                            // Links are made in both directions, so ReverseAll can spread from
                            // either entry.
                            elementEntries[j].AddIntersected(elementEntries[i]);
                            elementEntries[i].AddIntersected(elementEntries[j]);
                            }
                        }
                    }
                // Runs only after every pair is linked, since CheckEnds walks complete neighbour
                // lists.
                foreach (var eachElementEntry in elementEntries)
                    {
                    eachElementEntry.CheckEnds();
                    }
                // Add the entry info on the table
                foreach (var entry in elementEntries)
                    {
                    // Only flipped entries are toggled into the table; unflipped ones leave any
                    // earlier mark as it is.
                    if (entry.IsReversed)
                        AddToReverseTable(entry.ContextEntity);
                    }
                }

            /// <summary>
            /// Gives every copied Pnt2dToLinElemFromPnt2dAndAngleRule the placement point as its
            /// user point and NaN as its distance along. Evaluate always passes a value, since its
            /// non-nullable point converts to a filled nullable.
            /// </summary>
            private void ChangeObjectPlacementDetails(Bentley.GeometryNET.DPoint3d? evaluationPoint)
                {
                foreach (var eachCopiedObject in m_copiedObjects)
                    {
                    Pnt2dToLinElemFromPnt2dAndAngleRule castToPnttoLinElemRule = eachCopiedObject as Pnt2dToLinElemFromPnt2dAndAngleRule;
                    if (castToPnttoLinElemRule != null && evaluationPoint.HasValue)
                        {
                        castToPnttoLinElemRule.UserPoint = evaluationPoint.Value;
                        castToPnttoLinElemRule.DistanceAlong = double.NaN;
                        }
                    }
                }
            /// <summary>
            /// When the shadow's effective entity is a copied external reference present in the
            /// map, the shadow's master is replaced by the context entity chosen for it; other
            /// shadows keep their master.
            /// </summary>
            private void ReplaceShadowMaster(LinearEntity2dInPlanShadow shadowEntity, ContextMapping copyToContextExternalReferencesMap)
                {
                LinearEntity2dInPlan effective = shadowEntity.GetEffective();
                if (copyToContextExternalReferencesMap.SourceContains(effective))
                    {
                    Entity entity = copyToContextExternalReferencesMap.GetEquivalent(effective) as Entity;
                    shadowEntity.ReplaceMaster(entity as LinearEntity2dInPlan);
                    }
                }

            /// <summary>
            /// Re-points one copied enhanced rule from the copies of external references to the
            /// chosen context entities; non-enhanced rules are ignored.
            /// </summary>
            private void SwapRule(IRule rule, ContextMapping copyToContextExternalReferencesMap )
                {
                Bentley.RalmeNo.Model.EnhancedRule enhancedRule = rule as Bentley.RalmeNo.Model.EnhancedRule;
                if (enhancedRule != null)
                    {
                    foreach (Entity enhancedRuleTargetEntity in enhancedRule.TargetEntities)
                        {
                        // A rule whose target is itself one of the copied external references is
                        // left untouched; SwapReferences deletes those copies afterwards.
                        if (copyToContextExternalReferencesMap.SourceContains(enhancedRuleTargetEntity)) return;
                        }
                    // For a position rule the user point is projected onto its reference element's
                    // plan geometry before the entries are swapped. The temporary linear point is
                    // therefore measured on the element the copied rule referred to at that
                    // moment.
                    Pnt2dToLinElemPositionRule pttoposrule = rule as Pnt2dToLinElemPositionRule;
                    if (pttoposrule != null)
                        {
                        if (pttoposrule.ReferenceLinearElement != null && pttoposrule.ReferenceLinearElement.PlanGeometry != null)
                            {
                            var tempLinearPoint = pttoposrule.ReferenceLinearElement.PlanGeometry.ProjectPointOnPerpendicular(pttoposrule.UserPoint);
                            pttoposrule.SetTempLinearUserPoint(tempLinearPoint);
                            }
                        }
                    // Entries keep their tag; only the referenced object changes, and only for
                    // objects that have a context equivalent.
                    foreach (Entry entry in enhancedRule.Entries)
                        {
                        Entity contextEntity = copyToContextExternalReferencesMap.GetEquivalent(entry.ReferencedObject) as Entity;
                        if (contextEntity != null)
                            {
                            enhancedRule.ReplaceEntryReferencedObject((uint)entry.Tag, entry, contextEntity);
                            }
                        }
                    // Iterates over a copy of ReferencedEntities, so replacements made during the
                    // loop do not disturb the enumeration.
                    List<Entity> enhRefEntCopy = new List<Entity>(enhancedRule.ReferencedEntities);
                    foreach (var enhReftarget in enhRefEntCopy)
                        {
                        Entity contextEntity = copyToContextExternalReferencesMap.GetEquivalent(enhReftarget) as Entity;
                        if (contextEntity != null)
                            {
                            enhancedRule.ReplaceReferenceEntity(enhReftarget, contextEntity);
                            }
                        }
                    }
                }

            /// <summary>
            /// Runs three substitutions in order: shadow masters first, then rule references, and
            /// last the deletion of the copied external references with their intervals, after
            /// shadows and rules have been moved to the context entities. The source side of the
            /// map holds copies of the external references, not the originals.
            /// </summary>
            private void SwapReferences(IObjectTracker contextObjectSpace, ContextMapping copyToContextExternalReferencesMap)
                {
                // Substitute master of shadows recently added
                foreach (LinearEntity2dInPlanShadow shadow in this.TargetCivilCell.GetShadowEntities())
                    {
                    ReplaceShadowMaster(shadow, copyToContextExternalReferencesMap);
                    }

                // Substitute rules refences
                foreach (object entityObject in m_copiedObjects)
                    {
                    IRule rule = entityObject as IRule;
                    if(rule != null)
                        {
                        SwapRule(rule, copyToContextExternalReferencesMap);
                        }
                    }
                // Remove all ReturnedEntityCollection
                foreach (object externalObject in copyToContextExternalReferencesMap.GetSourceEntityList())
                    {
                    LinearEntity2dInPlan linearEntity2d = externalObject as LinearEntity2dInPlan;
                    if (linearEntity2d != null)
                        {
                        foreach (LinearEntity2d interval in linearEntity2d.Intervals)
                            {
                            // Each interval is marked and persisted before its base entity, so the
                            // base is deleted after everything built on it.
                            contextObjectSpace.MarkForDeletion(interval);
                            contextObjectSpace.PersistChanges(interval);
                            }
                        }
                    contextObjectSpace.MarkForDeletion(externalObject);                    
                    contextObjectSpace.PersistChanges(externalObject);
                    }
                }
            /// <summary>
            /// Returning true vetoes copying that child.
            /// </summary>
            private bool VetoDeepCopy(object child)
                {
                PointControl pointControl = child as PointControl;
                if (pointControl != null &&
                    pointControl.CurveWidening != null)
                    {
                    // CurveWidening ReferencingRulesParameter rule will create its own PointControl
                    return true;
                    }
                return false;
                }

            /// <summary>
            /// Check the geometric space
            /// </summary>
            /// <param name="entity"></param>
            private void CheckEntitySpace(GeometricEntity entity)
                {
                // Only reads the entity's space; nothing is changed or persisted here.
                GeometricSpace geometricSpace = entity.GeometricSpace;                    
                if(entity is ProfileEntity)
                    {

                    }
                }
            /// <summary>
            /// This method can be used for extract the list 
            /// </summary>
            /// <returns></returns>
            private ICollection<object> GetCopiedObjectList()
                {
                // Collects the objects the source cell reports for copying, minus the rules that
                // affect an optional reference the user answered with a context entity. The
                // context entity then keeps its own behaviour in the target. Needs
                // m_sourceToContextExternalReferencesMap, so Setup builds that map first.
                List<object> list = m_sourceElement.VirtualGetObjectsToCopy();
                // remove any optional reference being used in context model
                foreach (var optionalRef in m_sourceElement.GetOptionalExternalEntities())
                    {
                    var equivalent = m_sourceToContextExternalReferencesMap.GetEquivalent(optionalRef) as GeometricEntity;
                    if (equivalent != null)
                        {
                        // remove rules affecting optional reference
                        foreach (var rule in optionalRef.AllAffectingRules)
                            {
                            list.Remove(rule);
                            }
                        }
                    }
        
                // Deep-copies the remaining objects into the target space through m_copyConnector,
                // with VetoDeepCopy deciding which children are skipped.
                ICollection<object > objectList = Bentley.RalmeNo.Objects.ObjectImplementationHelper.DeepCopy(m_targetObjectSpace, list, m_copyConnector, null, new Bentley.RalmeNo.Objects.ObjectImplementationHelper.VetoDeepCopyDelegate(this.VetoDeepCopy));
                // Results are persisted in two passes: geometric entities first, then every other
                // object.
                foreach (object unknownObject in objectList)
                    {
                    if (unknownObject is GeometricEntity)
                        {
                        CheckEntitySpace(unknownObject as GeometricEntity);
                        m_targetObjectSpace.PersistChanges(unknownObject);
                        }
                    }
                foreach (object unknownObject in objectList)
                    {
                    if (!(unknownObject is GeometricEntity))
                        m_targetObjectSpace.PersistChanges(unknownObject);
                    }
                return objectList;
                }

            /// <summary>
            /// Yields the 3D perimeter of the copied cell. If several PerimeterBySurfaceEntityRule
            /// references exist, the last one enumerated is used. If none exists, one is created
            /// and persisted in the target space; as this is an iterator, that only happens when
            /// the result is enumerated.
            /// </summary>
            public IEnumerable<LinearEntity> GetRuledClippingEntities()
                {
                if(this.TargetCivilCell != null && this.TargetCivilCell != null)
                    { 
                    // Create a corridor by the shape of this civil cell.
                    IEnumerable<PerimeterBySurfaceEntityRule> rules = this.TargetCivilCell.GetRuleReferences<PerimeterBySurfaceEntityRule>();
                    PerimeterBySurfaceEntityRule rule = null;
                    foreach(PerimeterBySurfaceEntityRule item in rules)
                        {
                        rule = item;
                        }
                    if (rule == null)
                        {
                        rule = new PerimeterBySurfaceEntityRule(m_model.CivilModel, this.TargetCivilCell, m_model.ThreeDSpace.GetFeaturizedLinearEntity3dFactory());
                        this.m_targetObjectSpace.PersistChanges(rule);
                        }
                    // The perimeter is classed as internal construction each time it is yielded,
                    // whether the rule was found or created.
                    rule.TargetLinearEntity3d.GeometryClass = Bentley.RalmeNo.GeometryModel.GeometryClass.InternalConstruction;
                    yield return rule.TargetLinearEntity3d;
                    }
                }

            public void ClipCorridor(Corridor corridor)
                {
                // Materialising the list is what triggers the perimeter rule creation when it is
                // missing; with no target cell the list stays empty and the corridor is left
                // unchanged.
                List<LinearEntity> perimeters = new List<LinearEntity>(this.GetRuledClippingEntities());
                List<MeshSurfaceEntity> clippingSurfaces = new List<MeshSurfaceEntity>();
                if (perimeters.Count > 0)
                    { 
                    corridor.AddClippingPerimeters(this.m_targetObjectSpace, perimeters, clippingSurfaces, null, null);
                    }
                }
            /// <summary>
            /// Pairs each model-level container of the source cell's model with its counterpart in
            /// the target model: the civil model, its three status categories, plan space, name
            /// sets, corridor set and the geometric model itself. Setup wraps the result in the
            /// CopyConnector used by the deep copy.
            /// </summary>
            private ContextMapping GetCopyConnector(ContextMapping contextMappingIn)
                {
                var copyConnector = new ContextMapping();
                GeometricModel geometricModel = m_sourceElement.GeometricSpace.GeometricModel;
                CivilModel civilModel = geometricModel.CivilModel;
                ObjectStatusCategory infoCategory = geometricModel.CivilModel.WarningsCategory;
                ObjectStatusCategory warningCategory = geometricModel.CivilModel.ErrorsCategory;
                ObjectStatusCategory errorCategory = geometricModel.CivilModel.InformationCategory;
                PlanSpace planSpace = geometricModel.PlanSpace;
                ThreeDSpace threedSpace = geometricModel.ThreeDSpace;
                LinearEntityNameSet linNameSet = geometricModel.LinearEntityNameSet;
                PointEntityNameSet pointNameSet = geometricModel.PointEntityNameSet;
                SurfaceEntityNameSet surfNameSet = geometricModel.SurfaceEntityNameSet;
                CorridorSet corridorSet = geometricModel.CorridorSet;
                CivilModel contextCivilModel = m_model.CivilModel;
                ObjectStatusCategory contextInfoCategory = m_model.CivilModel.WarningsCategory;
                ObjectStatusCategory contextWarningCategory = m_model.CivilModel.ErrorsCategory;
                ObjectStatusCategory contextErrorCategory = m_model.CivilModel.InformationCategory;
                PlanSpace contextPlanSpace = m_model.PlanSpace;
                ThreeDSpace contextThreedSpace = m_model.ThreeDSpace; 
                LinearEntityNameSet contextLinNameSet = m_model.LinearEntityNameSet;
                PointEntityNameSet contextPointNameSet = m_model.PointEntityNameSet;
                SurfaceEntityNameSet contextSurfNameSet = m_model.SurfaceEntityNameSet;
                CorridorSet contextCorridorSet = m_model.CorridorSet;

                // Only create when needed to avoid having a model without terrain
                if (threedSpace != null)
                    {                     
                    m_model.CreateThreeDSpaceIfNotExist();
                    // The target 3D space is created only when the source model has one, and then
                    // paired with it.
                    copyConnector.Add(threedSpace, m_model.ThreeDSpace);
                    }
                copyConnector.Add(civilModel, contextCivilModel);
                copyConnector.Add(infoCategory, contextInfoCategory);
                copyConnector.Add(warningCategory, contextWarningCategory);
                copyConnector.Add(errorCategory, contextErrorCategory);
                copyConnector.Add(geometricModel, m_model);
                copyConnector.Add(planSpace, contextPlanSpace);
                copyConnector.Add(linNameSet, contextLinNameSet);
                copyConnector.Add(pointNameSet, contextPointNameSet);
                copyConnector.Add(surfNameSet, contextSurfNameSet);
                copyConnector.Add(geometricModel.GeometricComponentNameSet, m_model.GeometricComponentNameSet);
                copyConnector.Add(corridorSet, contextCorridorSet);
                // The target civil model must have its content management data set model before
                // the source cell adds its own copy context references to the mapping.
                contextCivilModel.GetOrCreateDataSetModel<ContentManagementModel.ContentManagementModel>(this.m_targetObjectSpace, ContentManagementModel.ContentManagementModel.GetFactory(), true);
                if (contextCivilModel != null)
                    m_sourceElement.CreateCopyContextReferences(m_targetObjectSpace, m_sourceObjectSpace, contextCivilModel, copyConnector);

                return copyConnector;
                }
            /// <summary>
            /// Accepts corridor element, corridor and DTM rules. Setup and a dynamic Evaluate
            /// install this filter on the target space, and a final Evaluate clears it.
            /// </summary>
            private bool RuleEvaluationFilter(object rule)
                {
                return rule is BaseCorridorElementRule || rule is BaseCorridorRule || rule is DTMEntityRule;
                }

            /// <summary>
            /// Performs the copy once every context reference is recorded. The filter is set on
            /// every call, but the copy runs only the first time; later calls return once
            /// m_copiedObjects exists. Each step feeds the next. The source-to-context map feeds
            /// the connector, and the connector drives the deep copy. The copy yields the
            /// copy-to-context map, which drives the swaps on rules, shadows and the copied cell
            /// before AutoReverseReferences decides orientation.
            /// </summary>
            public void Setup()
                {
                m_targetObjectSpace.SetRuleEvaluatorFilter(new Bentley.RalmeNo.Objects.RuleEvaluatorFilter(RuleEvaluationFilter));
                if (m_copiedObjects != null)
                    return;
                m_sourceToContextExternalReferencesMap = CreateMappingBetweenSourceAndContextExternalReferences();
                // Create a copy connector and forward
                ContextMapping mapping = GetCopyConnector(m_sourceToContextExternalReferencesMap);
                m_copyConnector = new CopyConnector(mapping);

                // Create a object list for copy
                m_copiedObjects = GetCopiedObjectList();
                // Maps each copy of a source reference to its context entity, and each context
                // entity to the copy of the source shadow. A reference without a plan shadow, such
                // as a point, gets only the first entry.
                ContextMapping copyToContextExternalReferencesMap = new ContextMapping();
                m_contextExternalReferencesToShadowMap = new ContextMapping();
                // Create a mapping between the context external reference to the shadow copy
                foreach (var sourceEntity in m_sourceToContextExternalReferencesMap.GetSourceEntityList())
                    {
                    object copyEntity = m_copyConnector.GetCopy(sourceEntity);
                    object contextEntity = m_sourceToContextExternalReferencesMap.GetEquivalent(sourceEntity);
                    copyToContextExternalReferencesMap.Add(copyEntity, contextEntity);
                    var sourceShadowEntity = m_sourceExternalRefList.GetShadowOf(sourceEntity as GeometricEntity);
                    if (sourceShadowEntity != null)
                        {
                        GeometricEntity copyShadowEntity = m_copyConnector.GetCopy(sourceShadowEntity) as GeometricEntity;
                        m_contextExternalReferencesToShadowMap.Add(contextEntity, copyShadowEntity);
                        }
                    }
                //
                // Perform the copy governed by the copyToContextExternalReferencesMap
                //
                SwapReferences(m_targetObjectSpace, copyToContextExternalReferencesMap);
                CivilCell contextEntityCivilCell = this.TargetCivilCell;
                // Remove extra shadow
                contextEntityCivilCell.Prune();
                //
                // Process context shadow entries.  Substitute master-cel.metadata for master-context
                //
                if (m_sourceElement.NestedComponentsList.Count > 0)
                    {
                    // CheckValidity reports false for this copy until IsValid is set again.
                    contextEntityCivilCell.IsValid = false;
                    }
                // Swaps the copied cell's own references, nested components first, with the same
                // copy-to-context map.
                contextEntityCivilCell.SwapReferences(copyToContextExternalReferencesMap);
                // remove corridors affascted by external enties
                contextEntityCivilCell.RemoveFromInternals(copyToContextExternalReferencesMap.GetEquivalentEntityList());

                // The cell is persisted before AutoReverseReferences so the swapped shadows are
                // stored before orientation is computed.
                m_targetObjectSpace.PersistChanges(contextEntityCivilCell);
                // Uses the swapped shadows and the full context list; its result goes into
                // m_reverseTable, which Evaluate writes to the shadows.
                AutoReverseReferences();
                // Seems that ModelSyncronization for direct Civil cell copy is not traversing registry changes so forcing the persist
                foreach (var eq in mapping.GetEquivalentEntityList())
                    {
                    m_targetObjectSpace.PersistChanges(eq);
                    }
                }

            /// <summary>
            /// Call after Setup for each placement point; before Setup it only changes the rule
            /// filter. A dynamic evaluation keeps the filter installed by Setup, and a final
            /// evaluation clears it. Placement rules receive the point first. The shadows then get
            /// their orientation and are touched, and last the intersection selector rules receive
            /// the point.
            /// </summary>
            public void Evaluate(Bentley.GeometryNET.DPoint3d evaluationPoint, bool isDynamic)
                {
                if (isDynamic)
                    {
                    m_targetObjectSpace.SetRuleEvaluatorFilter(new Bentley.RalmeNo.Objects.RuleEvaluatorFilter(RuleEvaluationFilter));
                    }
                else
                    {
                    // After that only the presentation rules are evaluated
                    m_targetObjectSpace.SetRuleEvaluatorFilter(null);
                    }
                    
                if (m_copiedObjects == null)
                    return;
                ChangeObjectPlacementDetails(evaluationPoint);
                OrientExternalEntitiesInContextAndTouch();
                
                SetIntersectionSelectorPoints(evaluationPoint);
                }

            public object GetCopy(Entity sourceElement)
                {
                // Looks the source object up in the copy connector; needs Setup to have created
                // the connector.
                return m_copyConnector.GetCopy(sourceElement);
                }

            public CivilCell TargetCivilCell
                {
                // The copy of the source cell recorded by the connector; fails with a null
                // reference before Setup.
                get { return m_copyConnector.GetCopy(m_sourceElement) as CivilCell; }
                }
            }
        #endregion


        #region class CivilCellTags
        /// <summary>
        /// Link type strings that tell the cell's relations apart: the same embedded and referenced
        /// collections are filtered by these tags to get internals, shadows, externals, optionals
        /// and boundary DTMs.
        /// </summary>
        private class CivilCellTags
            {
            #region Constants
            const string className = "Bentley.RalmeNo.GeometryModel.CivilCell";
            #endregion Constants

            #region Tags
            public const string TAG_ExternalEntity = "Bentley.RalmeNo.GeometryModel.CivilCellExternalEntity";
            public const string TAG_ExternalEntityInterval = "Bentley.RalmeNo.GeometryModel.CivilCellExternalEntityInterval";
            public const string TAG_OptionalExternalEntity = "Bentley.RalmeNo.GeometryModel.CivilCellOptionalExternalEntity";
            public const string TAG_OptionalExternalEntityInterval = "Bentley.RalmeNo.GeometryModel.CivilCellOptionalExternalEntityInterva";
            public const string TAG_InternalEntity = "Bentley.RalmeNo.GeometryModel.CivilCellInternalEntity";
            public const string TAG_ShadowEntity = "Bentley.RalmeNo.GeometryModel.CivilCellShadowEntity";
            public const string TAG_InternalShadowEntity = "Bentley.RalmeNo.GeometryModel.CivilCellInternalShadowEntity";
            public const string TAG_BoundaryDTMs = "Bentley.RalmeNo.GeometryModel.CivilCellBoundaryDTMs";
            #endregion Tags

            #region Constructors
            private CivilCellTags()
                {
                }
            #endregion Constructors
            }
        #endregion class CivilCellTags
        #region class SwitchReferenceHandler
        /// <summary>
        /// Used by SwitchReferences(IDictionary) to re-point embedded rules from external entities
        /// to their new shadows; m_shadows maps each external entity to its shadow.
        /// </summary>
        private class SwitchReferenceHandler
            {
            #region Private Variables
            private IDictionary<Entity, LinearEntity2dInPlanShadow> m_shadows;
            private CivilCell m_thisCell;
            #endregion Private Variables

            #region Constructors
            public SwitchReferenceHandler(CivilCell civilCell, IDictionary<Entity, LinearEntity2dInPlanShadow> shadows)
                {
                m_thisCell = civilCell;
                m_shadows = shadows;
                }
            #endregion Constructors

            #region Methods
            /// <summary>
            /// A reference to a shadow is looked up by that shadow's effective entity. A direct
            /// reference to an external entity with a new shadow is replaced by that shadow. A
            /// reference to an older shadow keeps that shadow but chains its master to the new one
            /// and embeds the old shadow as an internal shadow. A reference with no entry in the
            /// map stays as it is.
            /// </summary>
            public void SwitchReference(Bentley.RalmeNo.Model.EnhancedRule.ReferenceReplacer replacer)
                {
                Entity entity = replacer.EntityToReplace;
                LinearEntity2dInPlanShadow shadow = entity as LinearEntity2dInPlanShadow;
                if (shadow != null)
                    entity = shadow.GetEffective();

                LinearEntity2dInPlanShadow newShadow;
                if (m_shadows.TryGetValue(entity, out newShadow))
                    {
                    if (shadow != null)
                        {
                        // When the rule already points at the new shadow nothing is chained, which
                        // also keeps a shadow from becoming its own master.
                        if (shadow != newShadow)
                            {
                            shadow.ReplaceMasterByShadow(newShadow);
                            m_thisCell.AddEmbeddedShadow(shadow);
                            }
                        }
                    else
                        {
                        replacer.Replace(newShadow);
                        }
                    }
                }
            #endregion Methods
            }
        #endregion class SwitchReferenceHandler

        #region Private Variables
        /// <summary>
        /// Holds the 3D exterior boundary produced by a boundary DTM hull rule; ExteriorBoundary3d
        /// reads and writes through it.
        /// </summary>
        private Bentley.RalmeNo.Objects.IObjectHolder m_boundaryHolder = new Bentley.RalmeNo.Objects.ObjectHolder();
        /// <summary>
        /// Cleared when a copied cell has nested components or when an embedded corridor's
        /// relationship changes; CreateCivilCell sets it after a successful creation.
        /// </summary>
        private bool m_isValid = true;
        #endregion Private Variables

        #region Constructors
        /// <summary>
        /// This constructor is protected because creatorless models must be
        /// instantiated only by their port and factory classes.
        /// </summary>
        protected CivilCell() : base(false) 
            {
            }
        /// <summary>
        /// The protected constructor
        /// </summary>
        /// <param name="assignNewSyncId">The variable holding the new Id</param>
        protected CivilCell(bool assignNewSyncId) : base(assignNewSyncId)
            {

            }
        /// <summary>
        /// This method instantiates the creatorless model.
        /// </summary>
        internal static CivilCell Create()
            {
            return new CivilCell();
            }
        /// <summary>
        /// Constructor for an external create rule
        /// </summary>
        /// <param name="geomSpace">Geometric Space</param>
        internal CivilCell(GeometricSpace geomSpace)
            : base(geomSpace, true)
            {
            }
        #endregion Constructors

        #region Properties
        internal Bentley.RalmeNo.Objects.IObjectHolder BoundaryHolder
            {
            get { return m_boundaryHolder; }
            set { m_boundaryHolder = value; }
            }
        #endregion Properties

        #region overrides

        /// <summary>
        /// Compares the embedded elements and embedded rules count of this cell with those of its copy
        /// </summary>
        /// <param name="copy">The copied civil cell</param>
        /// <returns>True if both cells hold the same number of embedded elements and rules</returns>
        private bool CompareToCopy(CivilCell copy)
            {
            // Only the number of entries in each list decides the result.
            List<QualifiedRelationEmbedding> sourceRelations = new List<QualifiedRelationEmbedding>();
            foreach (Entity entity in this.GetEmbeddedElements())
                {
                sourceRelations.Add(this.GetEmbeddingRelationToEntity(entity));
                }
            List<QualifiedRelationEmbedding> copyRelations = new List<QualifiedRelationEmbedding>();
            foreach (Entity entity in copy.GetEmbeddedElements())
                {
                copyRelations.Add(this.GetEmbeddingRelationToEntity(entity));
                }
            List<EnhancedRule> sourceRules = new List<EnhancedRule>();
            foreach (EnhancedRule rule in this.EmbeddedRules)
                {
                sourceRules.Add(rule);
                }
            List<EnhancedRule> copyRules = new List<EnhancedRule>();
            foreach (EnhancedRule rule in copy.EmbeddedRules)
                {
                copyRules.Add(rule);
                }
            return sourceRelations.Count == copyRelations.Count && sourceRules.Count == copyRules.Count;
            }

        /// <summary>
        /// Get all entities that will be deleted when user call Drop. This include dependents entities and components
        /// called internal by the compound rule.
        /// </summary>
        public override IEnumerable<Entity> GetEntitiesThatWillBeDeletedWithMe()
            {
            // Each internal entity is yielded before its own dependents; nothing is deduplicated,
            // so a dependent shared by two internal entities appears twice.
            foreach (GeometricEntity selfEntity in this.GetInternalEntities())
                {
                yield return selfEntity;
                foreach (Entity dependentOfEntity in selfEntity.GetEntitiesThatWillBeDeletedWithMe())
                    {
                    yield return dependentOfEntity;
                    }
                }
            }
        /// <summary>
        /// Constrained 2D points are skipped, so rule collection does not pass through them;
        /// non-geometric referenced entities are dropped too.
        /// </summary>
        private List<GeometricEntity> GetGeometricEntitiesFromRule(EnhancedRule rule)
            {
            List<GeometricEntity> geometricEntitiesInvolved = new List<GeometricEntity>();
            foreach (Entity entity in rule.ReferencedEntities)
                {
                if (entity is ConstrainedPointEntity2d) continue;
                GeometricEntity referenceEntity = entity as GeometricEntity;
                if (referenceEntity != null)
                    geometricEntitiesInvolved.Add(referenceEntity);
                }
            return geometricEntitiesInvolved;
            }

        /// <summary>
        /// Collects the enhanced rules that affect refEntity and, recursively, the rules that
        /// affect every other geometric entity those rules reference. Recursion stops at external
        /// references and at refEntity itself. Rules found through a referenced entity are added
        /// before the rule that led to them, and each rule is added once.
        /// </summary>
        private IEnumerable<EnhancedRule> GetRulesFromEmbeddedGeometricEntity(GeometricEntity refEntity, List<GeometricEntity> externalRefs)
            {
            List<EnhancedRule> rules = new List<EnhancedRule>();
            foreach (IRule affectRule in refEntity.AllAffectingRules)
                {
                EnhancedRule enhancedAffectRule = affectRule as EnhancedRule;
                if (enhancedAffectRule != null)
                    {
                    foreach (GeometricEntity affectedRuleReferencedEntity in this.GetGeometricEntitiesFromRule(enhancedAffectRule))
                        {
                        if (!externalRefs.Contains(affectedRuleReferencedEntity) && affectedRuleReferencedEntity != refEntity)
                            {
                            foreach (EnhancedRule enhancedRule in this.GetRulesFromEmbeddedGeometricEntity(affectedRuleReferencedEntity, externalRefs))
                                {
                                if (!rules.Contains(enhancedRule))
                                    {
                                    rules.Add(enhancedRule);
                                    }
                                }
                            }
                        }
                    if (!rules.Contains(enhancedAffectRule))
                        rules.Add(enhancedAffectRule);
                    }
                }
            return rules;
            }


        /// <summary>
        /// This methods give the list of rules to be embded when geometric elements are being embde in the cell using 
        /// the code in SetInternalEntities.
        /// </summary>
        /// <returns></returns>
        public virtual IList<EnhancedRule> GetRules()
            {
            // Unites, in order of discovery and without duplicates, the rules reachable from each
            // embedded element that is not also a referenced entity of the cell.
            List<EnhancedRule> rulesInvolved = new List<EnhancedRule>();
            IEnumerable<GeometricEntity> embeddedEntities = this.GetEmbeddedElements();
            List<GeometricEntity> referencedEntities = new List<GeometricEntity>(this.GetReferencedGeometricEntities());
            foreach (GeometricEntity refEntity in embeddedEntities)
                {
                if (!referencedEntities.Contains(refEntity))
                    {
                    IEnumerator enmRules = this.GetRulesFromEmbeddedGeometricEntity(refEntity, referencedEntities).GetEnumerator();
                    enmRules.Reset();
                    while (enmRules.MoveNext())
                        {
                        if (!rulesInvolved.Contains(enmRules.Current as EnhancedRule))
                            {
                            rulesInvolved.Add(enmRules.Current as EnhancedRule);
                            }
                        }
                    }
                }
            return rulesInvolved;
            }

        /// <summary>
        /// Returns the effective entity of a shadow, or the entity itself when it is not a shadow.
        /// </summary>
        /// <param name="entity">The entity whose effective entity is wanted</param>
        /// <returns>The master of the shadow if the entity is a shadow. Otherwise the same entity</returns>
        private Entity GetEffectiveEntity(Entity entity)
            {
            // Only plan shadows are resolved; any other entity, including null, is returned
            // unchanged.
            LinearEntity2dInPlanShadow preShadow = entity as LinearEntity2dInPlanShadow;
            if (preShadow != null)
                {
                entity = preShadow.GetEffective();
                }
            return entity;
            }
        /// <summary>
        /// Method used to get all shadows embedded in the cell that are not necessary. The result is a list of entities maybe empty that wasnt used during the creation of the cell.
        /// </summary>
        /// <returns></returns>
        private IEnumerable<LinearEntity2dInPlanShadow> Prune()
            {
            // Collects what each internal shadow's own Prune returns; removal is left to the
            // caller, as PruneCivilCell does.
            List<LinearEntity2dInPlanShadow> cleaned = new List<LinearEntity2dInPlanShadow>();
            foreach (LinearEntity2dInPlanShadow shadow in this.GetInternalShadowEntities())
                {
                cleaned.AddRange(shadow.Prune());
                }
            return cleaned;
            }
        /// <summary>
        /// Static method to get all shawdow entities contained by the cell and that are not needed
        /// </summary>
        /// <param name="objectTracker">The object space used to mark and delete the entities</param>
        /// <param name="civilCell">The civil cell that will be pruned</param>
        public static void PruneCivilCell(Bentley.RalmeNo.Objects.IObjectSpace objectTracker, CivilCell civilCell)
            {
            // Each removable shadow is marked and persisted on its own, and the cell is persisted
            // last so it is stored after all removals.
            foreach (var remove in civilCell.Prune())
                {
                objectTracker.MarkForDeletion(remove);
                // Delete, so that outout does not becomes unnecessarily heavy 
                objectTracker.PersistChanges(remove);
                }
            objectTracker.PersistChanges(civilCell);
            }
        /// <summary>
        /// Embed a shadow entity
        /// </summary>
        /// <param name="shadow">A shawdow of a linear entity<remarks> One of the 2 types of shadow. See <see cref="LinearEntity2dInPlanShadow"/></remarks></param>
        private void AddEmbeddedShadow(LinearEntity2dInPlanShadow shadow)
            {
            // Skips a shadow already embedded with the internal shadow tag, so SwitchReference can
            // reach the same shadow through several rules and still embed it once.
            foreach (LinearEntity2dInPlanShadow embeddedShadow in this.GetInternalShadowEntities())
                {
                if (embeddedShadow == shadow)
                    return;
                }
            this.AddEmbeddedElement(shadow, CivilCellTags.TAG_InternalShadowEntity);
            }
        /// <summary>
        /// ruleList is used as a set shared by all entities of one SetInternalEntities call, and
        /// its values are unused. Every enhanced rule affecting the entity is embedded. From the
        /// mandatory rule references, only design standard to linear element rules are embedded.
        /// Each rule is embedded once.
        /// </summary>
        private void EmbedEnhanceRules(Entity internalEntity, Dictionary<EnhancedRule, bool> ruleList)
            {
            foreach (IRule rule in internalEntity.AllAffectingRules)
                {
                EnhancedRule enhancedRule = rule as EnhancedRule;
                if (enhancedRule != null && !ruleList.ContainsKey(enhancedRule))
                    {
                    AddRule(enhancedRule);
                    ruleList.Add(enhancedRule, false);
                    }
                }
            foreach (var rule in internalEntity.AllRuleReferencesMandatory)
                {
                if (DesignStandardsAccessor.IsBaseDesignStandardToLinElemRule(rule))
                    {
                    EnhancedRule enhancedRule = rule as EnhancedRule;
                    if (enhancedRule != null && !ruleList.ContainsKey(enhancedRule))
                        {
                        AddRule(enhancedRule);
                        ruleList.Add(enhancedRule, false);
                        }
                    }
                }
            }
        /// <summary>
        /// Applies the delegate to every embedded rule and then to each nested component, so
        /// references inside nested cells are switched too.
        /// </summary>
        protected override void SwitchReferences(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate)
            {
            foreach (EnhancedRule enhancedRule in this.EmbeddedRules)
                {
                enhancedRule.SwitchReferences(switchReferencesDelegate);
                }
            foreach (GeometricComponent component in this.NestedComponents)
                {
                component.SwitchReferencesInternal(switchReferencesDelegate);
                }
            }
        /// <summary>
        /// Wraps the external-to-shadow dictionary in a SwitchReferenceHandler and runs it over
        /// embedded rules and nested components through the base class.
        /// </summary>
        private void SwitchReferences(IDictionary<Entity, LinearEntity2dInPlanShadow> shadows)
            {
            SwitchReferenceHandler switchRef = new SwitchReferenceHandler(this, shadows);
            Bentley.RalmeNo.Model.EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate = new EnhancedRule.SwitchReferenceDelegate(switchRef.SwitchReference);
            base.SwitchReferences(switchReferencesDelegate);
            }
        /// <summary>
        /// Writes a header built from message, one debug line per entity in the form index : [debug
        /// id] type, and a separator line.
        /// </summary>
        private static void LogEntityList<T>(string message, IEnumerable<T> list) where T : Entity
            {
            int index = 0;
            Logger.Log.debug(message + "==>");
            foreach (T ent in list)
                {
                Entity e = ent;
                Logger.Log.debug("    {0} : [{1}] {2}", index++, e.DebugID, e.GetType());
                }
            Logger.Log.debug("=====================================================================");
            }
        private void AddExternalReferences(IList<GeometricEntity> externalRefList, IList<string> externalRefNameList, Dictionary<Entity, LinearEntity2dInPlanShadow> shadows, bool optional)
            {
            // The name list is matched to the reference list by position and must be at least as
            // long; a null reference is skipped together with its name. Each linear plan reference
            // has its shadow recorded in shadows. Dictionary.Add throws if the same entity is
            // added twice, including once as external and once as optional.
            for (int i = 0; i < externalRefList.Count; ++i)
                {
                GeometricEntity insertedEntity = externalRefList[i];
                if (insertedEntity != null)
                    {
                    LinearEntity2dInPlanShadow shadow = AddExternalEntity(insertedEntity, optional);
                    if (shadow != null)
                        {
                        shadows.Add(insertedEntity, shadow);
                        }
                    if (optional)
                        SetOptionalReferenceName(insertedEntity, externalRefNameList[i]);
                    else
                        SetExternalReferenceName(insertedEntity, externalRefNameList[i]);
                    }
                }
            }
        private void Initialize(IList<GeometricEntity> externalRefList, IList<GeometricEntity> optionalRefList, IList<string> externalRefNameList, IList<string> optionalRefNameList, IEnumerable<Entity> dependents, IList<GeometricComponent> nestedComponents)
            {
            // Internals are embedded first, so AddExternalEntity can hand the embedded elements to
            // CreateShadow. References and shadows come next. Embedded rules are switched from
            // external entities to shadows last, because that needs the dictionary filled by both
            // reference lists.
            SetInternalEntities(dependents, externalRefList, nestedComponents);
            Dictionary<Entity, LinearEntity2dInPlanShadow> switchDictionary = new Dictionary<Entity, LinearEntity2dInPlanShadow>();
            AddExternalReferences(externalRefList, externalRefNameList, switchDictionary, false);
            AddExternalReferences(optionalRefList, optionalRefNameList, switchDictionary, true);
            SwitchReferences(switchDictionary);
            }
        /// <summary>
        /// This method is the real creator for a Civil Cell. All parameters except for the model and name can be NULL
        /// are used for create the cell.
        /// </summary>
        /// <param name="model"></param>
        /// <param name="name"></param>
        /// <param name="dependentList"></param>
        /// <param name="externalRefList"></param>
        /// <param name="externalRefNameList"></param>
        /// The dependents list of entities are all the dependents elements both direct like the external references or indirects reference like two external reference or other geometry
        /// elements that are required to generate the one of the external references or for dependency with other entities.
        /// Both external reference list and the dependent list are related in the ordering. The calling code must make sure this is respected otherwise dependable
        /// list and external will not work as expected. One way to control this is to call GetDependentsFromRootList followed by FindEntityIndices to get a consistent order
        /// for both of the list. 
        /// <param name="nestedComponents"></param>
        /// <returns></returns>
        /// The civil cell to be created.
        /// <remarks>
        /// This type is used during cell creation.</remarks>
        public static CivilCell Create(GeometricModel model, string name, IList<GeometricEntity> externalRefList, IList<GeometricEntity> optionalRefList, IList<string> externalRefNameList, IList<string> optionalRefNameList, IEnumerable<Entity> dependents, IList<GeometricComponent> nestedComponents)
            {
            // The cell is added to the model by name before any content is embedded.
            CivilCell civilCell = model.AddCivilCell(name);
            civilCell.Initialize(externalRefList, optionalRefList, externalRefNameList, optionalRefNameList, dependents, nestedComponents);
            return civilCell;
            }

        internal bool CheckValidityInternalEntities()
            {
            // True when at least one internal entity is not a shadow. An empty internal list, or
            // one made only of shadows, gives false, and CreateCivilCell then discards the new
            // cell.
            bool result = false;
            foreach (GeometricEntity entity in this.GetInternalEntities())
                {
                if (!(entity is LinearEntity2dInPlanShadow))
                    {
                    result = true;
                    }
                }
            return result;
            }
        /// <summary>
        /// Add an external reference to the cell
        /// </summary>
        /// <param name="entity">The external reference to be added.</param>
        /// <param name="optional">flag indicating if the entity is being embed as an optional external reference</param>
        /// <returns>A shadow of that entity so in the cell we only substitute masters</returns>
        private LinearEntity2dInPlanShadow AddExternalEntity(GeometricEntity entity, bool optional)
            {
            // Only linear plan references get a shadow, embedded with the shadow tag. The
            // reference itself is linked with the external or optional tag in every case. Other
            // kinds, such as point entities, make the method return null.
            LinearEntity2dInPlan shadow = null;
            LinearEntity2dInPlan externalEntity = entity as LinearEntity2dInPlan;
            if (externalEntity != null)
                {
                // The embedded elements are listed before the new shadow is embedded, so the
                // shadow is not in the list CreateShadow receives.
                List<GeometricEntity> noShadowEntities = new List<GeometricEntity>(GetEmbeddedElements());
                shadow = externalEntity.CreateShadow(noShadowEntities);
                AddEmbeddedElement(shadow, CivilCellTags.TAG_ShadowEntity);
                }
            AddReferencedElement(entity, optional ? CivilCellTags.TAG_OptionalExternalEntity : CivilCellTags.TAG_ExternalEntity);
            var castedShadow = shadow as LinearEntity2dInPlanShadow;
            return castedShadow;
            }

        private IEnumerable<GeometricEntityReference> GetShadowEntityReferences()
            {
            return this.GetGeometricEntityReferences(CivilCellTags.TAG_ShadowEntity);
            }
        private IEnumerable<GeometricEntityReference> GetInternalShadowEntityReferences()
            {
            return this.GetGeometricEntityReferences(CivilCellTags.TAG_InternalShadowEntity);
            }
        /// <summary>
        /// Skips links whose entity is missing or not a plan shadow.
        /// </summary>
        private IEnumerable<LinearEntity2dInPlanShadow> GetInternalShadowEntities()
            {
            foreach (GeometricEntityReference geometricEntityReference in this.GetInternalShadowEntityReferences())
                {
                LinearEntity2dInPlanShadow ent = geometricEntityReference.ReferencedGeometricEntity as LinearEntity2dInPlanShadow;
                if (ent != null)
                    yield return ent;
                }
            }
        private IEnumerable<LinearEntity2dInPlanShadow> GetShadowEntities()
            {
            foreach (GeometricEntityReference geometricEntityReference in this.GetShadowEntityReferences())
                {
                LinearEntity2dInPlanShadow ent = geometricEntityReference.ReferencedGeometricEntity as LinearEntity2dInPlanShadow;
                if (ent != null) yield return ent;
                }
            }
        /// <summary>
        /// Get references list in the case user created a cell
        /// </summary>
        /// <returns>The user external reference entities</returns>
        public IEnumerable<GeometricEntityReference> GetExternalGeometricEntityReferences()
            {
            // Only this cell's own external links; GetExternalEntities also adds those of nested
            // cells.
            return this.GetGeometricEntityReferences(CivilCellTags.TAG_ExternalEntity);
            }

        public IEnumerable<GeometricEntity> GetExternalEntities()
            {
            // Create a list of entities that will filtered out from these results. It will be use mostly to filter out elements from nested cells that are out of
            // the scope of this cell.
            List<GeometricEntity> filterOutEntities = new List<GeometricEntity>();
            // Yields the cell's own external references first, then those of nested civil cells,
            // recursively. References that are this cell's own externals or embedded elements are
            // left out, since they are resolved inside this cell. The filter list is filled while
            // the first loop runs, so it is complete before any nested cell is asked.
            foreach (GeometricEntityReference geometricEntityReference in GetExternalGeometricEntityReferences())
                {
                filterOutEntities.Add(geometricEntityReference.ReferencedGeometricEntity);
                yield return geometricEntityReference.ReferencedGeometricEntity;
                }

            filterOutEntities.AddRange(GetInternalEntities(true));

            foreach (GeometricComponent component in this.NestedComponents)
                {
                CivilCell cell = component as CivilCell;
                if (cell != null)
                    {
                    // Do not allow nested cell to have external reference out of context of this civil cell. We filter the list of external reference here.
                    foreach (GeometricEntity nestedEntity in cell.GetExternalEntities(true, filterOutEntities))
                        yield return nestedEntity;
                    }
                }

            }

        /// <summary>
        /// Get external reference in the case user created a cell
        /// </summary>
        /// <returns>The user external reference entities</returns>
        private IEnumerable<GeometricEntity> GetExternalEntitiesWithOptionals()
            {
            // Optional references come only from this cell's own links, not from nested cells.
            foreach (GeometricEntity entity in this.GetExternalEntities())
                {
                yield return entity;
                }
            foreach (GeometricEntityReference geometricEntityReference in this.GetOptionalExternalGeometricEntityReferences())
                {
                yield return geometricEntityReference.ReferencedGeometricEntity;
                }
            }
        /// <summary>
        /// Embed a DTM entity as a boundary of the civil cell.
        /// </summary>
        /// <param name="dtmEntity"></param>
        /// <returns></returns>
        public void CreateBoundaryDTM(DTMEntity dtmEntity)
            {
            // A hull rule over the DTM produces a 3D entity that becomes the exterior boundary and
            // is classed as internal construction. The DTM is then linked with the boundary tag
            // and the rule embedded. A null DTM changes nothing. The model's 3D space must exist,
            // since its factory builds the boundary.
            if (dtmEntity != null)
                {
                CivilModel civilModel = this.GeometricSpace.GeometricModel.CivilModel;
                ILinearEntity3dFactory factory = this.GeometricSpace.GeometricModel.ThreeDSpace.GetFeaturizedLinearEntity3dFactory();
                LinEnt3dByDTMEntityHullRule boundaryDTMRule = new LinEnt3dByDTMEntityHullRule(civilModel, dtmEntity, factory);
                this.ExteriorBoundary3d = boundaryDTMRule.TargetLinearEntity3d;
                boundaryDTMRule.TargetLinearEntity3d.GeometryClass = GeometryClass.InternalConstruction;
                AddReferenceBoundaryDTM(dtmEntity);
                this.AddRule(boundaryDTMRule);
                }
            }

        /// <summary>
        /// Remove a boundary DTM embedded entity. This method works the same way the CreateBoundaryDTM does, remove a boundary linear entity and clean from memory the rule as well.
        /// </summary>
        /// <param name="dtmEntity">The dtm that is the reference in the embedded boundary to be removed</param>
        public void RemoveBoundaryDTM(DTMEntity dtmEntity)
            {
            if (this.ExteriorBoundary3d != null)
                {
                // Only the first rule affecting the boundary is examined. When it is a hull rule,
                // it is removed together with the DTM link; otherwise the loop ends with no
                // change. The boundary holder itself is not cleared here.
                foreach (IRule rule in ExteriorBoundary3d.AllAffectingRules)
                    {
                    LinEnt3dByDTMEntityHullRule affectingRule = rule as LinEnt3dByDTMEntityHullRule;
                    if (affectingRule == null)
                        break;
                    this.RemoveRule(affectingRule);
                    RemoveReferenceBoundaryDTM(dtmEntity);
                    return;
                    }
                }
            }

        /// <summary>
        /// This methos returns a collection of <see cref="DTMEntity"/> objects that were used as boundary for the civil cell.
        /// </summary>
        /// <returns>The enumeration with all the boundaries embedded</returns>
        public IEnumerable<DTMEntity> GetBoundaryDTMEntities()
            {
            // Yields null for a boundary link whose entity is not a DTMEntity.
            foreach (GeometricEntityReference geometricEntityReference in this.GetBoundaryDTMReferences())
                {
                yield return geometricEntityReference.ReferencedGeometricEntity as DTMEntity;
                }
            }

        /// <summary>
        /// Auxiliar method used to check if whe linear entity2D in plan is an interval of a external reference. This method is called from the SetInternalEntities
        /// method so it can remove Linear Entities from the list of entities to be embedden in the cell. If any internal linear entity is an interval of an external
        /// reference it doesnt have to be embedded in the cell because the base external reference will have to be embedded.
        /// </summary>
        /// <param name="entity">The linear element verified if is an interval</param>
        /// <param name="externalRefList">The list of external references</param>
        /// <returns></returns>
        private bool IsIntervalOfExternal(LinearEntity2dInPlan entity, IEnumerable<GeometricEntity> externalRefList)
            {
            // Only a direct base counts: an interval of an interval whose base is external is not
            // matched.
            LinearEntity2d baseLinear = entity.BaseLinearEntity2d;
            if (baseLinear != null)
                {
                foreach (GeometricEntity external in externalRefList)
                    {
                    if (baseLinear == external)
                        return true;
                    }
                }
            return false;
            }
        /// <summary>
        /// Main method used to compute all entities that need to be embedded and fixed in the cell.
        /// </summary>
        /// <param name="internalEntitylist">This is the list of entities found from the user root entities list</param>
        /// <param name="externalRefList">This is the list of externals that need to be checked against the internal list because if any entity in the internal list
        /// is an interval we dont need to embedded.</param>
        /// <param name="nestedComponents">A complete list of cells that are involved in the internal entities list. If any internal entity is in a nested cells we need to embedded
        /// too.</param>
        private void SetInternalEntities(IEnumerable<Entity> internalEntitylist, IEnumerable<GeometricEntity> externalRefList, IList<GeometricComponent> nestedComponents)
            {
            // Entities owned by a nested component are skipped, since AddNestedComponent at the
            // end brings them in. Of the rest, only linear plan, unconstrained 2D point, surface,
            // 3D linear and profile entities are embedded. A linear plan entity that is an
            // interval of an external reference is left out. Parameters contribute only their
            // rules.
            Dictionary<EnhancedRule, bool> ruleList = new Dictionary<EnhancedRule, bool>();
            foreach (Entity internalEntity in internalEntitylist)
                {
                GeometricEntity geometricEntity = internalEntity as GeometricEntity;
                if (geometricEntity != null)
                    {
                    GeometricComponent parent = geometricEntity.MasterParentComponent;
                    if (!nestedComponents.Contains(parent))
                        {
                        LinearEntity2dInPlan linearEntity2D = geometricEntity as LinearEntity2dInPlan;
                        PointEntity2d pointEntity2D = geometricEntity as PointEntity2d;
                        // A constrained point is treated as an unsupported kind, so it is never
                        // embedded.
                        if (pointEntity2D != null && pointEntity2D is ConstrainedPointEntity2d)
                            {
                            pointEntity2D = null;
                            }
                        SurfaceEntity surfEntity = geometricEntity as SurfaceEntity;
                        LinearEntity3d linearEntity3D = geometricEntity as LinearEntity3d;
                        ProfileEntity profileEntity = geometricEntity as ProfileEntity;
                        if ((linearEntity2D != null || pointEntity2D != null || surfEntity != null || linearEntity3D != null || profileEntity != null) && (linearEntity2D == null || !IsIntervalOfExternal(linearEntity2D, externalRefList)))
                            {
                            AddEmbeddedElement(geometricEntity, CivilCellTags.TAG_InternalEntity);
                            // Names not inherited are registered in the cell's name set for their
                            // kind. 3D linear and profile entities are embedded but have no name
                            // set here, and an empty name is not registered.
                            if (!geometricEntity.IsNamedByInheritence)
                                {
                                string entityName = geometricEntity.Name;
                                if (!string.IsNullOrEmpty(entityName))
                                    {
                                    if (linearEntity2D != null)
                                        {
                                        this.LinearEntityNameSet.Add(entityName, linearEntity2D);
                                        }
                                    else if (pointEntity2D != null)
                                        {
                                        this.PointEntityNameSet.Add(entityName, pointEntity2D);
                                        }
                                    else if (surfEntity != null)
                                        {
                                        this.SurfaceEntityNameSet.Add(entityName, surfEntity);
                                        }
                                    }
                                }
                            EmbedEnhanceRules(geometricEntity, ruleList);
                            }
                        }
                    }
                else if (internalEntity is Parameter)
                    {
                    EmbedEnhanceRules(internalEntity, ruleList);
                    }
                }
            foreach (GeometricComponent component in nestedComponents)
                {
                AddNestedComponent(component);
                }
            }
        /// <summary>
        /// Get list of internal references in the case user created a cell
        /// </summary>
        /// <returns>The list of internal references</returns>
        /// <remarks>Used in external call</remarks>
        public IEnumerable<GeometricEntity> GetInternalEntities()
            {
            // Links whose entity is missing are skipped.
            foreach (GeometricEntityReference geometricEntityReference in GetInternalGeometricEntityReferences())
                {
                if (geometricEntityReference.ReferencedGeometricEntity != null)
                    yield return geometricEntityReference.ReferencedGeometricEntity;
                }
            }
        /// <summary>
        /// Get the name of the Geometric Entity provided this entity is already embedded in the cell
        /// </summary>
        /// <param name="geometricEntity">The geometric enttiy in whose name is wanted to be know</param>
        /// <returns>A name that in Cell Edit can be optionally modified by user when it creates a new instance of that cell</returns>
        public string GetExternalReferenceName(GeometricEntity geometricEntity)
            {
            // Reads the name through the base lookup, unlike GetOptionalExternalReferenceName,
            // which searches the optional links.
            return this.GetGeometricEntityReferenceName(geometricEntity);
            }
        /// <summary>
        /// Set a name for a optional or external reference geometric entity that is embedded in the cell as an external reference
        /// </summary>
        /// <param name="geometricEntity">The embedded external geometric entity </param>
        /// <param name="name">The name</param>
        private void SetExternalReferenceName(GeometricEntity geometricEntity, string name)
            {
            this.SetGeometricEntityReferenceName(geometricEntity, name, CivilCellTags.TAG_ExternalEntity);
            }
        private void SetOptionalReferenceName(GeometricEntity geometricEntity, string name)
            {
            this.SetGeometricEntityReferenceName(geometricEntity, name, CivilCellTags.TAG_OptionalExternalEntity);
            }
        /// <summary>
        /// Returns all the internal entities in this cell and eventually in the nested internal cells.
        /// </summary>
        /// <param name="allowNestedComponent">If false all nested cells will not be return as internal references. If true than the nested cells will return the internal references.</param>
        /// <returns>The internal entities</returns>
        public IEnumerable<GeometricEntity> GetInternalEntities(bool allowNestedComponent)
            {
            // With true, every embedded element is returned, shadows included; with false, only
            // entities linked with the internal tag.
            if (allowNestedComponent)
                {
                foreach (GeometricEntity now in this.GetEmbeddedElements())
                    {
                    yield return now;
                    }
                }
            else
                {
                foreach (GeometricEntity ent in this.GetInternalEntities())
                    {
                    yield return ent;
                    }
                }
            }
        /// <summary>
        /// Return a list of objects that the copy feature worries over when copying a civil cell
        /// </summary>
        /// <returns></returns>
        protected override List<object> VirtualGetObjectsToCopy()
            {
            // The list runs in this order: the cell itself, its own external references, its
            // shadows, optional references including those of nested cells, its internal entities,
            // embedded rules, then the objects each nested component reports. CopyContext removes
            // some rules from this list before deep copying.
            List<object> source = new List<object>();
            GeometricComponent.AddToResultList(source, this);

            foreach (GeometricEntity entity in GetExternalEntities(false, null))
                {
                AddElementToResultList(entity, source);
                }

            foreach (GeometricEntity entity in GetShadowEntities())
                {
                AddElementToResultList(entity, source);
                }

            foreach (GeometricEntity entity in GetOptionalExternalEntities())
                {
                AddElementToResultList(entity, source);
                }

            foreach (GeometricEntity entity in GetInternalEntities(false))
                {
                AddElementToResultList(entity, source);
                }

            foreach (EnhancedRule rule in this.EmbeddedRules)
                {
                GeometricComponent.AddToResultList(source, rule);
                }

            foreach (GeometricComponent component in this.NestedComponents)
                {
                foreach (var objectToCopy in component.GetObjectsToCopy())
                    {
                    GeometricComponent.AddToResultList(source, objectToCopy);
                    }
                }
            return source;
            }
        public bool NeedsADataPoint
            {
            get
                {
                // True when any embedded rule implements IIntersectionSelectorPointRule, the kind
                // CopyContext feeds the placement point to; nested components are not searched.
                foreach (EnhancedRule embeddedRule in this.EmbeddedRules)
                    {
                    if (embeddedRule is Bentley.RalmeNo.GeometryModel.IIntersectionSelectorPointRule)
                        return true;
                    }
                return false;
                }
            }
        /// <summary>
        /// Adds am optional external entity
        /// </summary>
        /// <param name="entity">The entity that will be embedded as an optional reference in the cell</param>
        public void AddOptionalExternalEntity(GeometricEntity entity)
            {
            // Adds one optional reference to an existing cell. For a linear plan entity, embedded
            // rule references are switched from it to its new shadow. Other kinds only get the
            // link, and no name is set.
            LinearEntity2dInPlanShadow shadow;
            shadow = AddExternalEntity(entity, true);
            if (shadow != null)
                {
                Dictionary<Entity, LinearEntity2dInPlanShadow> switchDictionary = new Dictionary<Entity, LinearEntity2dInPlanShadow>();
                switchDictionary.Add(entity, shadow);
                SwitchReferences(switchDictionary);
                }
            }
        /// <summary>
        /// Remove a optional reference from the civil cell
        /// </summary>
        /// <param name="entity">The entity that was embedded as an optional reference in the cell</param>
        /// <remarks>compliments AddOptionalExternalEntity</remarks>
        public void RemoveOptionalExternalEntity(GeometricEntity entity)
            {
            // Removes only the optional link; a shadow created for the entity stays embedded.
            RemoveReferencedElement(entity, CivilCellTags.TAG_OptionalExternalEntity);
            }

        public IEnumerable<GeometricEntityReference> GetOptionalExternalGeometricEntityReferences()
            {
            return this.GetGeometricEntityReferences(CivilCellTags.TAG_OptionalExternalEntity);
            }

        public IEnumerable<GeometricEntity> GetOptionalExternalEntities()
            {
            // Own optional references first, then those of nested civil cells, recursively.
            foreach (GeometricEntityReference geometricEntityReference in this.GetOptionalExternalGeometricEntityReferences())
                {
                yield return geometricEntityReference.ReferencedGeometricEntity;
                }

            // Get inner components optional external entities. They also were being treated as inner entities in the cell
            foreach (Bentley.RalmeNo.GeometryModel.GeometricComponent component in this.NestedComponents)
                {
                CivilCell innerCivilCell = component as CivilCell;
                if (innerCivilCell != null)
                    {
                    foreach (GeometricEntity innerComponentEntity in innerCivilCell.GetOptionalExternalEntities())
                        {
                        yield return innerComponentEntity;
                        }
                    }
                }
            }
        /// <summary>
        /// Gets the name of an omptional external referencec being embedded in the cell
        /// </summary>
        /// <param name="geometricEntity">The geometric entity that is being embedded as an optional reference</param>
        /// <returns></returns>
        public string GetOptionalExternalReferenceName(GeometricEntity geometricEntity)
            {
            // Returns the relation name stored on the optional link, or an empty string when the
            // entity is not an optional reference of this cell itself.
            foreach (GeometricEntityReference reference in GetOptionalExternalGeometricEntityReferences())
                {
                if (reference.ReferencedGeometricEntity == geometricEntity)
                    return reference.Relation.Name;
                }
            return string.Empty;
            }

        public bool IsOptionalExternalReference(GeometricEntity geometricEntity)
            {
            // Searches only this cell's optional links, not nested cells.
            foreach (GeometricEntityReference reference in GetOptionalExternalGeometricEntityReferences())
                {
                if (reference.ReferencedGeometricEntity == geometricEntity)
                    return true;
                }
            return false;
            }

        public bool IsBoundaryDTM(GeometricEntity entity)
            {
            foreach (GeometricEntityReference reference in GetBoundaryDTMReferences())
                {
                if (reference.ReferencedGeometricEntity == entity)
                    return true;
                }
            return false;
            }

        public LinearEntity3d ExteriorBoundary3d
            {
            get { return m_boundaryHolder.ObjectReference as LinearEntity3d; }
            set { m_boundaryHolder.ObjectReference = value; }
            }

        private void RemoveFromInternals(System.Collections.IEnumerable entities)
            {
            // Drops only the internal link for each entity, and skips objects that are not
            // entities; Setup uses it to unlink context entities from the copied cell.
            foreach (object obj in entities)
                {
                Entity ent = obj as Entity;
                if (ent != null)
                    {
                    this.RemoveByLinkType(ent, CivilCellTags.TAG_InternalEntity);
                    }
                }
            }

        internal override void SwapReferences(ContextMapping contextMapping)
            {
            // Nested components are swapped before the cell's own references.
            foreach (GeometricComponent component in this.NestedComponents)
                {
                component.SwapReferences(contextMapping);
                }
            base.SwapReferences(contextMapping);
            }
        /// <summary>
        /// Reference a DTM as a boundary referenced component.
        /// </summary>
        /// <param name="entity">The DTM entity to use as boundary</param>
        private void AddReferenceBoundaryDTM(DTMEntity entity)
            {
            AddReferencedElement(entity, CivilCellTags.TAG_BoundaryDTMs);
            }
        /// <summary>
        /// Remove a reference to a DTM that was added as boundary
        /// </summary>
        /// <param name="entity">the DTM that should not more be used as boundary</param>
        private void RemoveReferenceBoundaryDTM(DTMEntity entity)
            {
            RemoveReferencedElement(entity, CivilCellTags.TAG_BoundaryDTMs);
            }
        /// <summary>
        /// Get the list of referenced boundary DTMs
        /// </summary>
        /// <returns>The list of referenced boundary DTMS</returns>
        private IEnumerable<GeometricEntityReference> GetBoundaryDTMReferences()
            {
            return GetGeometricEntityReferences(CivilCellTags.TAG_BoundaryDTMs);
            }
        private IEnumerable<GeometricEntityReference> GetInternalGeometricEntityReferences()
            {
            return GetGeometricEntityReferences(CivilCellTags.TAG_InternalEntity);
            }

        private IEnumerable<GeometricEntity> GetExternalEntities(bool allowNestedComponent, IList<GeometricEntity> filterOutEntities)
            {
            foreach (GeometricEntityReference geometricEntityReference in GetExternalGeometricEntityReferences())
                {
                if (filterOutEntities == null || !filterOutEntities.Contains(geometricEntityReference.ReferencedGeometricEntity))
                    yield return geometricEntityReference.ReferencedGeometricEntity;
                }

            if (allowNestedComponent)
                {
                foreach (GeometricComponent component in this.NestedComponents)
                    {
                    CivilCell cell = component as CivilCell;
                    if (cell != null)
                        {
                        foreach (GeometricEntity nestedEntity in cell.GetExternalEntities(allowNestedComponent, filterOutEntities))
                            yield return nestedEntity;
                        }
                    }
                }
            }

        protected override void AddRootEntitiesInternal(Entity.AddRelatedEntityDelegate addEntity)
            {
            // Every external reference, including those surfaced from nested cells, becomes a root
            // after the base roots.
            base.AddRootEntitiesInternal(addEntity);
            foreach (Entity entity in GetExternalEntities())
                {
                addEntity(entity, null);
                }
            }

        public void ForceEvaluate(Bentley.RalmeNo.Objects.IObjectTracker objectSpace)
            {
            // Only corridors among the direct nested components are collected. They are sorted by
            // SortCorridorListByDependencyOrder, and each is flagged and forced through its base
            // rule. The cell is persisted afterwards.
            List<Corridor> corridors = new List<Corridor>();
            foreach (Bentley.RalmeNo.GeometryModel.GeometricComponent comp in this.NestedComponents)
                {
                Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor = comp as Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor;
                if (corridor != null)
                    corridors.Add(corridor);
                }
            Corridor.SortCorridorListByDependencyOrder(corridors);
            foreach (Corridor corridor in corridors)
                {
                corridor.ForceEvaluate = true;
                corridor.BaseRule.ForceEvaluate(objectSpace);
                }
            objectSpace.PersistChanges(this);
            }

        internal bool IsValid
            {
            get { return m_isValid; }
            set { m_isValid = value; }
            }

        public bool CheckValidity()
            {
            string message;
            // False when the cell was marked invalid or when the integrity check fails; the
            // failure message is discarded.
            return m_isValid && CheckIntegrity(out message);
            }

        protected override void CheckIntegrity(BCML report)
            {
            // After the base checks, one log entry prefixed with " : " is added when this cell's
            // integrity check fails.
            base.CheckIntegrity(report);
            string message;
            if (!CheckIntegrity(out message))
                {
                report.AddLog(true, this, " : " + message);
                }
            }

        /// <summary>
        /// Checks that the cell has real internal entities and that every linear external reference has its shadow
        /// </summary>
        /// <param name="errorMessage">The reason of the failure, empty when the cell is sound</param>
        /// <returns>True if the cell is sound</returns>
        private bool CheckIntegrity(out string errorMessage)
            {
            // An empty message means the check passed.
            errorMessage = "";
            if (!CheckValidityInternalEntities())
                {
                errorMessage = "Internal entities all shadow.";
                return false;
                }
            // Maps each shadow's effective entity to the shadow; Dictionary.Add throws if two
            // shadows share one. Only linear plan externals, including those surfaced from nested
            // cells, must have a shadow; points and other kinds pass.
            Dictionary<GeometricEntity, GeometricEntity> shadowOfMap = new Dictionary<GeometricEntity, GeometricEntity>();
            foreach (LinearEntity2dInPlanShadow entity in GetShadowEntities())
                {
                LinearEntity2dInPlanShadow shadow = entity;
                if (shadow == null)
                    {
                    errorMessage = "Invalid shadow entity.";
                    return false;
                    }
                shadowOfMap.Add(shadow.GetEffective(), shadow);
                }
            foreach (GeometricEntity external in GetExternalEntities())
                {
                GeometricEntity shadowOfExternal;
                if (external is LinearEntity2dInPlan && !shadowOfMap.TryGetValue(external, out shadowOfExternal))
                    {
                    errorMessage = "External ref entity misses shadow entity.";
                    return false;
                    }
                }
            return true;
            }

        ISynchronizableRule IRule.AsSynchronizable
            {
            // Returns null: the cell has no synchronizable form.
            get { return null; }
            }

        /// <summary>
        /// Encapsulated method for checking if should delete this component
        /// </summary>
        /// <param name="changeInfo"></param>
        /// <returns></returns>
        private bool IsDeletionChangeOnExternalEntity(Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo)
            {
            // True only for a change on this cell that meets four conditions. It goes through a
            // relationship of class Component__Entity_Referencing, that relationship's target was
            // deleted, and the relation carries the external or optional tag. Losing an internal,
            // shadow or boundary DTM link does not match.
            if (changeInfo.CLRObject == this && changeInfo.IsOnRelationshipEvenEmbedded && changeInfo.RelationshipChangeInfo != null &&
                changeInfo.RelationshipChangeInfo.TargetIsDeleted && changeInfo.RelationshipChangeInfo.RelationClass.Name == "Component__Entity_Referencing")
                {
                Bentley.RalmeNo.Objects.ModelRelationshipInfo modelRelationshipInfo = changeInfo.RelationshipChangeInfo.ModelRelationshipInfo;
                if (modelRelationshipInfo != null)
                    {
                    // Look in the external reference list
                    foreach (Bentley.RalmeNo.Model.QualifiedRelationReferencing mre in modelRelationshipInfo.GetAllCLRObjects<Bentley.RalmeNo.Model.QualifiedRelationReferencing>())
                        {
                        if (mre != null && mre.ModelRelationship != null)
                            {
                            if (mre.Type == CivilCellTags.TAG_ExternalEntity ||
                                mre.Type == CivilCellTags.TAG_OptionalExternalEntity)
                                {
                                return true;
                                }
                            }
                        }
                    }
                }
            return false;
            }
        /// <summary>
        /// Encapsulated method for checking evaluation flag
        /// </summary>
        /// <param name="changeInfo"></param>
        /// <returns></returns>
        private bool IsRelationshipChangeOnCorridor(Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo)
            {
            // True for a relationship change on an embedded corridor of this cell.
            return (changeInfo.CLRObject == this && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject is Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor && changeInfo.IsOnRelationshipEvenEmbedded);
            }
        RuleEvaluationReport IModelRule.Evaluate(Bentley.RalmeNo.Objects.IObjectTracker objectTracker,
                                                 IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents,
                                                 Bentley.RalmeNo.Objects.DependencyCycleInfo transactionInfo)
            {
            // Events are handled in order. The first deletion of an external or optional reference
            // drops the whole cell and ends evaluation, with a critical failure if the drop is
            // refused. A relationship change on an embedded corridor clears IsValid once; the
            // IsValid test keeps later events from persisting the cell again.
            foreach (Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo in changeEvents)
                {
                if (this.IsDeletionChangeOnExternalEntity(changeInfo))
                    {
                    //Drop CivilCell
                    if (!GeometricComponent.DropGeometricComponent(objectTracker, this))
                        {
                        return new RuleEvaluationReport(RuleProcessingStatus.Failure,
                                                    LogSeverity.Critical,
                                                    StringLocalizer.Instance.GetLocalizedString("UnableToDrop"),
                                                    StringLocalizer.Instance.GetLocalizedString("ComponentIsNested"));
                        }
                    return new RuleEvaluationReport(RuleProcessingStatus.Success);
                    }

                //Set evaluated flag to false
                if (this.IsValid && this.IsRelationshipChangeOnCorridor(changeInfo))
                    {
                    this.IsValid = false;
                    objectTracker.PersistChanges(this);
                    }
                }

            return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }

        bool IRule.EvaluateOnNew
            {
            get { return false; }
            }

        bool IRule.EvaluateWhenReadOnly
            {
            get
                {
                return false;
                }
            }
        
        EvaluationMode IRule.EvaluationMode
            {
            get 
                { 
                return EvaluationMode.Sequential; 
                }
            }

        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
            {
            // Reports only the name sets this cell actually fills. A nested cell impacts the
            // matching sets of its nesting component, a top-level cell those of the geometric
            // model. Example: a cell with named linear entities but no named points yields only
            // the linear set.
            if (this.NestingComponent != null)
                {
                // This rule is a compound rule and will impact all NamedEntitySets of this parent cell.
                if (this.LinearEntityNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.NestingComponent.LinearEntityNameSet);
                if (this.SurfaceEntityNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.NestingComponent.SurfaceEntityNameSet);
                if (this.PointEntityNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.NestingComponent.PointEntityNameSet);
                if (this.GeometricComponentNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.NestingComponent.GeometricComponentNameSet);
                }
            else
                {
                // This rule has no nesting cell and could be the rule of any objects inside GeometricModel.
                // CivilCell only impacts part of NamedEntitySet which its object named.
                if (this.LinearEntityNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.GeometricSpace.GeometricModel.LinearEntityNameSet);
                if (this.SurfaceEntityNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.GeometricSpace.GeometricModel.SurfaceEntityNameSet);
                if (this.PointEntityNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.GeometricSpace.GeometricModel.PointEntityNameSet);
                if (this.GeometricComponentNameSet.Count > 0)
                    yield return new RuleImpactOnTarget(ChangeSetElementState.New, this.GeometricSpace.GeometricModel.GeometricComponentNameSet);
                }
            }

        bool IRule.HasImpact(Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo)
            {
            // Uses the same two tests as Evaluate, so the rule is run only for events Evaluate
            // acts on.
            if (IsDeletionChangeOnExternalEntity(changeInfo)) return true;
            if (this.IsValid && this.IsRelationshipChangeOnCorridor(changeInfo)) return true;
            return false;
            }

        RuleState IRule.RuleState
            {
            get
                {
                // Always independent; assignments are ignored.
                return RuleState.Independent;
                }
            set { }
            }
        bool IRule.IsInterestedByPresentationChanges
            {
            get { return false; }
            }
        bool IRule.IsInterestedByChangeForPresentation
            {
            get { return false; }
            }
        IEnumerable<RuleInterestReference> IRule.GetInterests()
            {
            // The cell is its own only interest.
            yield return new RuleInterestReference(this);
            }
        bool IRule.CanHaveManyInterests
            {
            get { return false; }
            }
        #endregion
        #region CreateContext class
        /// <summary>
        /// Gathers the inputs of a new civil cell while references are picked. Each accepted
        /// external reference reruns the dependency analysis, whose dependents and nested
        /// components are what CreateCivilCell embeds. Optional references are stored only with
        /// their names. Name lists stay parallel to reference lists by position.
        /// </summary>
        public class CreateContext
            {
            private List<GeometricEntity> m_externalRefList;
            private List<string> m_externalRefNameList;
            private List<GeometricEntity> m_optionalRefList;
            private List<string> m_optionalRefNameList;
            private List<Entity> m_dependentsList;
            private List<GeometricComponent> m_nestedComponentList;
            private List<Entity> m_missingReferencesList;
            private bool m_containsDependentFromAnotherCell;

            public CreateContext()
                {
                // Dependency results stay null until the first external reference is added.
                m_externalRefList = new List<GeometricEntity>();
                m_externalRefNameList = new List<string>();
                m_optionalRefList = new List<GeometricEntity>();
                m_optionalRefNameList = new List<string>();
                }

            public bool NoExternalReferences
                {
                get { return m_externalRefList == null || m_externalRefList.Count == 0; }
                }

            /// <summary>
            /// Predicate handed to the dependency analysis. It is true for an interval whose base
            /// is a root, for a 3D linear entity whose active parent plan entity is a root, and for
            /// an entity in a long section space whose linear definition is a root. Anything else
            /// gives false, including non-geometric entities that are not intervals.
            /// </summary>
            private static bool IsNotAllowedRootComponent(IList<GeometricEntity> rootList, Entity entity)
                {
                //Check for intervals of root components since 
                //roots can have out "noninterval" rules arent dependents
                IntervalDefinition intEntity = entity as IntervalDefinition;
                if (intEntity != null)
                    {
                    LinearEntity2d baseEntity = intEntity.BaseLinearEntity2d;
                    if (baseEntity != null)
                        {
                        if (rootList.Contains(baseEntity))
                            return true;
                        }
                    }

                GeometricEntity geoEntity = entity as GeometricEntity;
                if (geoEntity == null)
                    return false;

                LinearEntity2dInPlan linEntity2d = null;
                LinearEntity3d linEntity3d = geoEntity as LinearEntity3d;
                if (linEntity3d != null)
                    linEntity2d = linEntity3d.ParentActiveLinearEntity2dInPlan;
                if (linEntity2d == null)
                    {
                    LongSectionSpace longSpace = geoEntity.GeometricSpace as LongSectionSpace;
                    if (longSpace != null)
                        linEntity2d = longSpace.LinearDefinition;
                    }

                if (linEntity2d != null)
                    {
                    if (rootList.Contains(linEntity2d))
                        return true;
                    }


                return false;
                }


            //Call after modifying creation context
            //Determine dependencies, missing references, nested components
            private void Reset()
                {
                // All three lists and the cross-cell flag are recomputed from scratch from the
                // current external references.
                m_dependentsList = null;
                m_nestedComponentList = null;
                m_missingReferencesList = null;
                DependencyAnalyzer.GetDependentsFromRootListForCopyCivilCell(m_externalRefList,
                                                                             out m_dependentsList,
                                                                             out m_nestedComponentList,
                                                                             out m_missingReferencesList,
                                                                             IsNotAllowedRootComponent,
                                                                             out m_containsDependentFromAnotherCell);
                }

            public IEnumerable<Entity> Dependents
                {
                // Returns null before the first analysis; MissingReferences and NestedComponents
                // throw at that point, as their lists are still null.
                get { return m_dependentsList == null ? null : m_dependentsList.AsReadOnly(); }
                }

            public IEnumerable<Entity> MissingReferences
                {
                get { return m_missingReferencesList.AsReadOnly(); }
                }

            public IEnumerable<GeometricEntity> ExternalReferences
                {
                get { return m_externalRefList.AsReadOnly(); }
                }

            public IEnumerable<GeometricEntity> OptionalReferences
                {
                get { return m_optionalRefList.AsReadOnly(); }
                }

            public IEnumerable<GeometricComponent> NestedComponents
                {
                get { return m_nestedComponentList.AsReadOnly(); }
                }

            private bool IsAnExternalReference(GeometricEntity entity)
                {
                return m_externalRefList.Contains(entity);
                }

            /// <summary>
            /// Add an external reference to current create context
            /// </summary>
            /// <param name="entity">The external reference to be added.</param>
            /// <param name="name">The name of the external reference</param>
            /// <returns>TRUE if external reference was added successfully . FALSE if the external reference brings in dependents from another cell.</returns>
            public bool AddExternalReference(GeometricEntity entity, string name)
                {
                // The entity is added before the analysis so it counts as a root. If the analysis
                // finds a dependent from another cell, the entity is removed and the analysis
                // rerun, so the stored results match the list again. The name is appended only on
                // success, keeping names and references aligned.
                m_externalRefList.Add(entity);
                Reset();
                if (m_containsDependentFromAnotherCell)
                    {
                    m_externalRefList.Remove(entity);
                    Reset();
                    return false;
                    }
                m_externalRefNameList.Add(name);
                return true;
                }

            private bool IsAnOptionalReference(GeometricEntity entity)
                {
                return m_optionalRefList.Contains(entity);
                }

            public void AddOptionalReference(GeometricEntity entity, string name)
                {
                // No analysis and no check happen here; the checks live in
                // GetLocateOptionalReferenceStatus.
                m_optionalRefList.Add(entity);
                m_optionalRefNameList.Add(name);
                }

            private bool IsADependentEntity(Entity entity)
                {
                return (m_dependentsList != null && m_dependentsList.Contains(entity));
                }

            public CivilCell CreateCivilCell(IObjectSpace objectSpace, string name)
                {
                // Returns null unless at least one external reference is a linear plan entity,
                // which also means an analysis has run and the dependency lists exist. The cell is
                // built in transient mode. If it ends up with no internal entity other than
                // shadows, the transients are released and null is returned. Otherwise they are
                // made persistent and the cell is marked valid.
                if (!IsCreationContextValid)
                    return null;
                objectSpace.StartTransientMode();
                CivilCell newCivilCell = CivilCell.Create(GeometricModel.GetGeometricModelAndCheckIfExist(objectSpace),
                                        name,
                                        m_externalRefList,
                                        m_optionalRefList,
                                        m_externalRefNameList,
                                        m_optionalRefNameList,
                                        m_dependentsList,
                                        m_nestedComponentList);
                objectSpace.PersistChanges(newCivilCell);
                if (!newCivilCell.CheckValidityInternalEntities())
                    {
                    objectSpace.ReleaseTransients();
                    return null;
                    }

                objectSpace.PersistTransients();
                newCivilCell.IsValid = true;
                objectSpace.PersistChanges(newCivilCell);

                return newCivilCell;
                }

            private bool IsDependencyValid
                {
                get
                    {
                    foreach (Entity entity in m_dependentsList)
                        {
                        if (entity.IsEmbedded)
                            return false;
                        }

                    foreach (GeometricComponent component in m_nestedComponentList)
                        {
                        if (component.IsEmbedded)
                            return false;
                        }
                    return true;
                    }
                }

            private bool IsCreationContextValid
                {
                get
                    {
                    // One linear plan external reference is enough; point references alone do not
                    // make a valid context.
                    foreach (GeometricEntity entity in m_externalRefList)
                        {
                        if (entity is LinearEntity2dInPlan)
                            return true;
                        }
                    return false;
                    }
                }

            public LocateExternalReferenceStatus GetLocateReferenceStatus(GeometricEntity geometricEntity)
                {
                LinearEntity2dInPlan linearInPlan = geometricEntity as LinearEntity2dInPlan;
                PointEntity2d pointInPlan = geometricEntity as PointEntity2d;
                // Checks run in order and the first match wins. An entity already inside a
                // component is refused, then one already chosen, then one with a dependency in
                // either direction on any chosen reference. Of the rest, only base linear plan
                // entities, not intervals, and 2D point entities succeed; anything else is
                // InvalidForCivilCell.
                if (geometricEntity != null && geometricEntity.ParentComponent != null)
                    return LocateExternalReferenceStatus.EmbeddedInComponent;

                if (IsAnExternalReference(geometricEntity))
                    return LocateExternalReferenceStatus.IsAlreadyAnExternalReference;

                foreach (GeometricEntity externalEntity in m_externalRefList)
                    {
                    if (externalEntity.DependsOn(geometricEntity))
                        return LocateExternalReferenceStatus.OtherExternalEntityDependsOnThis;
                    if (geometricEntity.DependsOn(externalEntity))
                        return LocateExternalReferenceStatus.DependsOnOtherExternalEntity;
                    }

                if (linearInPlan != null && linearInPlan.BaseLinearEntity2d == null) return LocateExternalReferenceStatus.Success;//Base Interval ok;
                if (pointInPlan != null) return LocateExternalReferenceStatus.Success;

                return LocateExternalReferenceStatus.InvalidForCivilCell;

                }
            public LocateOptionalExternalReferenceStatus GetLocateOptionalReferenceStatus(GeometricEntity geometricEntity)
                {
                // An optional reference must not already be an external or optional reference and
                // must be among the dependents found by the last analysis; before any external
                // reference is added, nothing qualifies.
                if (IsAnExternalReference(geometricEntity))
                    return LocateOptionalExternalReferenceStatus.IsAlreadyAnExternalReference;
                if (IsAnOptionalReference(geometricEntity))
                    return LocateOptionalExternalReferenceStatus.IsAlreadyAnOptionalReference;
                if (IsADependentEntity(geometricEntity))
                    return LocateOptionalExternalReferenceStatus.Success;

                return LocateOptionalExternalReferenceStatus.InvalidForCivilCell;
                }
            }
        #endregion CreateContext class

        #region Enums

        /// <summary>
        /// Results of CreateContext.GetLocateReferenceStatus, one value per rejecting check.
        /// </summary>
        public enum LocateExternalReferenceStatus
            {
            Success, EmbeddedInComponent, IsAlreadyAnExternalReference, DependsOnOtherExternalEntity,
            OtherExternalEntityDependsOnThis, InvalidForCivilCell
            }

        /// <summary>
        /// Results of CreateContext.GetLocateOptionalReferenceStatus.
        /// </summary>
        public enum LocateOptionalExternalReferenceStatus
            {
            Success, IsAlreadyAnExternalReference, IsAlreadyAnOptionalReference,
            InvalidForCivilCell
            }
        #endregion
        }
}
