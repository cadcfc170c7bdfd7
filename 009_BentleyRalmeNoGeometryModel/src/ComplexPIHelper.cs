using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs.No64;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model.CadSystemEntities;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model.CivilSystem;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Helper class affording prepackaged access to the common details of the
    /// gometry model associated with complexed linear entities also known as
    /// a "Piped Alignment" or PI aligned alignment.
    /// </summary>
    public class ComplexPIHelper
        {
        /// <summary>
        /// The tag for a ComplexLinElemToLinearEntity2dRule interested in automating construction of 
        /// the consituent geometry model based on the PI architecture.
        /// </summary>
        public static readonly Guid TAG_PIBasedLineRule = new Guid("{FE51C7CC-ACB6-4e57-98D3-C8EAD3F75A43}");

        private ComplexLinElemToLinearEntity2dRule m_complexLinElemToLinearEntity2dRule;
        private CivilModel m_model;
        private ILinearEntity2dFactory m_complexEntityFactory;
        private System.Collections.IList m_piList = new System.Collections.ArrayList();

        /// <summary>
        /// Constructor 
        /// </summary>
        internal ComplexPIHelper()
            {
            // nothing is done here because we want to use this to hide the defaultl constructor and require the other constructor
            }

        /// <summary>
        /// Constructor that will construct the PI based complex model.
        /// </summary>
        /// <param name="objectspace"></param>
        /// <param name="civilModel"></param>
        /// <param name="piEntries"></param>
        /// <param name="radii"></param>
        /// <param name="backTransitionDefinitions"></param>
        /// <param name="aheadTransitionDefinitions"></param>
        /// <param name="pointEntityFactory"></param>
        /// <param name="linearEntityFactory"></param>
        /// <param name="complexEntityFactory"></param>
        /// <param name="constrainedPointFactory"></param>
        public ComplexPIHelper(IObjectTracker objectspace, CivilModel civilModel, IEnumerable<PointEntryHolder> piEntries, RadiusEntry radii, TransitionDefinition backTransitionDefinitions, TransitionDefinition aheadTransitionDefinitions, IPointEntity2dFactory pointEntityFactory, ILinearEntity2dFactory linearEntityFactory, ILinearEntity2dFactory complexEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory)
            {
            m_model = civilModel;
            m_complexEntityFactory = complexEntityFactory;

            // fundamentally the only thing that defines this architecture is the list of PIs
            foreach (PointEntryHolder piEntry in piEntries)
                AddPI(piEntry);

            // the LinearEntity2d collection held by a ComplexLinElemToLinearEntity2dRule may have every LinearEntity2dInPlan pertaining
            // directly to a PI held in multiple instances of ComplexLinElemToLinearEntity2dRule and directly, or via collection member, 
            // referenced by through those collections
            SetLineRules(objectspace, civilModel, pointEntityFactory, linearEntityFactory);

            // Fillets start at index 1 and read the segment rules of both index and index+1. That
            // is why SetLineRules has to run first. Index 0 and the last index return without a
            // fillet inside SetTransitionRule.
            for (int index = 1; index < SortedPIsList.Count; index++)
                {
                SetTransitionRule(objectspace, civilModel, SortedPIsList[index] as PIHelper, index, radii, backTransitionDefinitions, aheadTransitionDefinitions, linearEntityFactory, constrainedPointFactory);
                }            

            this.ComplexLinElemToLinearEntity2dRule = ConstructComplexLinElemToLinearEntity2dRule(null, m_complexEntityFactory);
            }

        /// <summary>
        /// Add a PI to the model that's being monitored.
        /// </summary>
        /// <param name="objectTracker"></param>
        /// <param name="civilModel"></param>
        /// <param name="piEntry"></param>
        /// <param name="radius"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="pointEntityFactory"></param>
        /// <param name="linearEntityFactory"></param>
        /// <param name="constrainedPointFactory"></param>
        public void AddPI(IObjectTracker objectTracker, CivilModel civilModel, PointEntryHolder piEntry, RadiusEntry radius, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, IPointEntity2dFactory pointEntityFactory, ILinearEntity2dFactory linearEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory)
            {
            // The new PI is appended, so it is always the last one.
            AddPI(piEntry);

            // need to set the rule for the new tangent
            SetLineRule(objectTracker, civilModel, SortedPIsList[PICount - 1] as PIHelper, PICount - 1, pointEntityFactory, linearEntityFactory);

            // need to set the rule for the new transition
            SetTransitionRule(objectTracker, civilModel, SortedPIsList[PICount - 1] as PIHelper, PICount - 1, radius, backTransitionDefinition, aheadTransitionDefinition, linearEntityFactory, constrainedPointFactory);

            // need to update the rules for the previous PI if any
            if (PICount > 1)
                UpdateRules(PICount - 2);

            // finally update the rule on the new PI
            UpdateRules(PICount - 1);
            }

        /// <summary>
        /// just add the PI without messing with the rules
        /// </summary>
        /// <param name="pointEntry"></param>
        public void AddPI(PointEntryHolder pointEntry)
            {
            PIHelper piHelper = new PIHelper(pointEntry.Entry);
            SortedPIsList.Add(piHelper);
            }

        /// <summary>
        /// Update radius of the last curve (this will occur prior to the PI insertion in the context of the dialog so 
        /// the last PI rule doesn't exist.
        /// </summary>
        /// <param name="objectspace"></param>
        /// <param name="radius"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="linearEntityFactory"></param>
        /// <param name="constrainedPointFactory"></param>
        public void UpdateLastPITransition(IObjectTracker objectspace, RadiusEntry radius, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, ILinearEntity2dFactory linearEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory)
            {
            // PICount - 2 is the PI just before the last one. With 2 or fewer PIs it would be an
            // end point, which cannot have a fillet.
            if (PICount > 2)
                {
                SetTransitionRule(objectspace, m_model, SortedPIsList[PICount - 2] as PIHelper, PICount - 2, 
                    radius, backTransitionDefinition, aheadTransitionDefinition, linearEntityFactory, constrainedPointFactory);
                }
            }

        /// <summary>
        /// Replace an existing PI with a new one. Any segment associated with the
        /// replacement becomes dependent on the new PI.
        /// </summary>
        /// <param name="objectspace"></param>
        /// <param name="index"></param>
        /// <param name="newPiEntry"></param>
        /// <param name="radius"></param>
        /// <param name="backTransitionDefinition"></param>
        /// <param name="aheadTransitionDefinition"></param>
        /// <param name="pointEntityFactory"></param>
        /// <param name="linearEntityFactory"></param>
        /// <param name="constrainedPointFactory"></param>
        public void ReplacePI(IObjectTracker objectspace, int index, PointEntryHolder newPiEntry, RadiusEntry radius, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, IPointEntity2dFactory pointEntityFactory, ILinearEntity2dFactory linearEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory)
            {
            PIHelper piHelper = SortedPIsList[index] as PIHelper;
            // The point element is swapped inside the existing entry rather than the entry being
            // replaced. Rules that hold this entry or copies sharing it follow the new position.
            piHelper.PointEntry.SetNewPointElement(newPiEntry.PointElement);

            // The previous PI's fillet uses this PI's segment as its ahead tangent.
            if (index > 0)
                UpdateRules(index - 1);

            // This PI's own segment ends at the moved point.
            UpdateLineToPntRule(index);

            // The next PI's segment starts at the moved point.
            if (index < PICount - 1)
                UpdateRules(index + 1);

            if ((index > 0) && (index < PICount - 1))
                {
                // update the transition (already built or created) by using the new point (that is replacing some other point)
                this.SetTransitionRule(objectspace, this.m_model, piHelper, index, radius, backTransitionDefinition, aheadTransitionDefinition, linearEntityFactory, constrainedPointFactory);
                }
            }

        /// <summary>
        /// This is the overload for the above method which neglects the
        /// possibility of insertion of a new PI after the fact.
        /// </summary>
        /// <param name="index"></param>
        public void ReplacePI(int index, PointEntryHolder newPiEntry)
            {
            // Indices out of range are ignored silently.
            if ((index >= 0) && (index < PICount))
                {
                PIHelper piHelper = SortedPIsList[index] as PIHelper;
                piHelper.PointEntry.SetNewPointElement(newPiEntry.PointElement);

                if (index > 0)
                    UpdateRules(index - 1);

                UpdateRules(index);

                // The next PI's segment starts at the moved point.
                if (index < PICount - 1)
                    UpdateRules(index + 1);
                }
            }

        /// <summary>
        /// Remove a specific PI from the model
        /// </summary>
        /// <param name="index"></param>
        public void RemovePI(int index)
            {
            // After removal, every later PI shifts down by one. Here index now names the PI that
            // followed the removed one, and its segment must be rebuilt to start at the new
            // predecessor.
            SortedPIsList.RemoveAt(index);

            // have to update impacted rules
            if (index < PICount)
                UpdateRules(index);

            if (index > 0)
                UpdateRules(index - 1);

            if (index < PICount - 1)
                UpdateRules(index + 1);
            }

        /// <summary>
        /// Construction removal of the last PI because it can change the underlying collection composing the 
        /// piped alignment resulting in an (intentional) exception.
        /// </summary>
        public void RemoveLastPI()
            {
            // Removing the last PI changes which PI is last. That PI may no longer keep a fillet.
            SortedPIsList.RemoveAt(SortedPIsList.Count - 1);

            // have to update impacted rules
            if (PICount > 1)
                UpdateRules(PICount - 1);

            // The new last PI is an end point, so any fillet it held is cleared.
            PIHelper ph = SortedPIsList[PICount - 1] as PIHelper;
            if (ph.TransitionRule != null)
                ph.TransitionRule = null;

            // Regenerate/update the complex rule.  The code does not specifically change
            // the rule though the content of the piped alignment has been changed.  So it must be directed
            // to reconstitute the ComplexLinElemToLinearEntity2dRule.
            this.ComplexLinElemToLinearEntity2dRule = this.ConstructComplexLinElemToLinearEntity2dRule(this.ComplexLinElemToLinearEntity2dRule, m_complexEntityFactory);
            }

        /// <summary>
        /// Called at the approved end of PI entry to remove the dangling transition rule.
        /// </summary>
        public void PersistComplex()
            {
            // The last PI is an end point and cannot keep a fillet once entry is finished.
            PIHelper ph = SortedPIsList[PICount - 1] as PIHelper;
            if (ph.TransitionRule != null)
                ph.TransitionRule = null;

            // Regenerate/update the complex rule.  The code does not specifically change
            // the rule though the content of the piped alignment has been changed.  So it must be directed
            // to reconstitute the ComplexLinElemToLinearEntity2dRule.
            this.ComplexLinElemToLinearEntity2dRule = this.ConstructComplexLinElemToLinearEntity2dRule(this.ComplexLinElemToLinearEntity2dRule, m_complexEntityFactory);
            }
            
        /// <summary>
        /// Builds one straight segment per consecutive pair of PIs. The segment ending at PI i is
        /// stored on PI i, so PI 0 gets none here. Example: 4 PIs give 3 segments, on PIs 1, 2 and
        /// 3.
        /// </summary>
        internal void SetLineRules(IObjectTracker objectTracker, CivilModel civilModel, IPointEntity2dFactory pointEntityFactory, ILinearEntity2dFactory linearEntityFactory)
            {
            for (int i = 1; i < SortedPIsList.Count; i++)
                {
                PIHelper pi = SortedPIsList[i] as PIHelper;
                this.SetLineRule(objectTracker, civilModel, pi, i, pointEntityFactory, linearEntityFactory);
                }
            }

        /// <summary>
        /// Stores on pi a line rule from the previous PI's entry to pi's own entry. Shallow copies
        /// are passed so the rule holds its own entry objects.
        /// </summary>
        internal void SetLineRule(IObjectTracker objectTracker, CivilModel civilModel, PIHelper pi, int index, IPointEntity2dFactory pointEntityFactory, ILinearEntity2dFactory linearEntityFactory)
            {
            PointEntry origEntry = pi.PointEntry.ShallowCopy() as PointEntry;
            PointEntry newEntry = pi.PointEntry.ShallowCopy() as PointEntry;

            if (index > 0)
                {
                PIHelper prevPi = SortedPIsList[index - 1] as PIHelper;
                origEntry = prevPi.PointEntry.ShallowCopy() as PointEntry;
                }

            pi.LineSegmentRule = new LineSegmentRule(civilModel, new LineByOriginThroughPointRule(civilModel, origEntry, newEntry), new SegmentDefinition(origEntry, newEntry), linearEntityFactory);

            // This LinearEntity2d had to be tagged when construction of the rule above caused the default 
            // construction of a point entity.  At this point regardless and in order to suit PI processing need set allow
            // point entities to be PI points.
            pi.LineSegmentRule.SetTag(TAG_PIBasedLineRule);

            // At index 0 the origin and the end are the same point, giving a zero-length segment.
            // It is marked as construction geometry so it is not treated as part of the alignment.
            if (index == 0)
                {
                pi.LineSegmentRule.TargetLinearEntity.GeometryClass = GeometryClass.Construction;
                }

            objectTracker.PersistChanges(pi.LineSegmentRule);
            }

        /// <summary>
        /// Creates, updates or removes the fillet at an interior PI. The back tangent is the PI's
        /// own segment (from PI index-1 to PI index). The ahead tangent is the next PI's segment
        /// (from PI index to PI index+1). Both line rules must exist before this runs.
        /// </summary>
        internal void SetTransitionRule(IObjectTracker objectspace, CivilModel civilModel, PIHelper pi, int index, RadiusEntry radius, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, ILinearEntity2dFactory linearEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory)
            {
            // An end PI has a segment on only one side, so there is no pair of tangents to fillet.
            if (index == 0 || index == (SortedPIsList.Count - 1))
                {
                return; // the first and last points can't have corner cutts
                }

            LinearEntity2d backEntity = pi.LineSegmentRule.TargetLinearEntity;
            // This value is overwritten below by the next PI's segment once the neighbours are
            // known.
            LinearEntity2d aheadEntity = pi.LineSegmentRule.TargetLinearEntity;
            TransitionSector sector = TransitionSector.Inside;

            PIHelper prevPi = SortedPIsList[index - 1] as PIHelper;
            PIHelper nextPi = SortedPIsList[index + 1] as PIHelper;
            aheadEntity = nextPi.LineSegmentRule.TargetLinearEntity;

            // A zero-length ahead segment (the next PI sits on this one) has no direction to
            // fillet against. Any existing rule is left as it is.
            if (aheadEntity.BaseGeometry.Length == 0.0)
                {
                return;
                }

            // A radius of 0 means a sharp corner. Any existing fillet and its target entity are
            // deleted so that no stale arc stays in the alignment.
            if (radius.Value == 0.0)
                {
                // make sure transition rule is removed
                if (pi.TransitionRule != null)
                    {
                    if (pi.TransitionRule.TargetLinearEntity != null)
                        {
                        objectspace.MarkForDeletion(pi.TransitionRule.TargetLinearEntity);
                        objectspace.PersistChanges(pi.TransitionRule.TargetLinearEntity);
                        }

                    pi.TransitionRule = null;
                    }

                return;
                }

            // The midpoint of the chord from the previous PI to the next PI lies on the inner side
            // of the corner. It is used as the near point that picks which sector the fillet is
            // placed in.
            LinearElement segment = new Bentley.RalmeNo.LinearGeometry.Line(prevPi.PointEntry.PointElement.Coordinates, nextPi.PointEntry.PointElement.Coordinates);
            TLCLTFromAnyToAnyConstructor lct = new TLCLTFromAnyToAnyConstructor(backEntity.BaseGeometry, aheadEntity.BaseGeometry, true);
            lct.NearPoint = segment.GetPointAtDistanceOffset(segment.Length / 2.0, 0.0).Coordinates;
            lct.Radius = radius.Value;
            sector = lct.GetNearPointSector(false, lct.NearPoint);

            if (pi.TransitionRule == null)
                {
                // arc rule
                pi.TransitionRule = new FilletRule(civilModel, new OptionEntry<FilletMethod>(FilletMethod.Curve), radius,
                    backEntity, new OffsetEntry(0.0), new TaperDefinition(), backTransitionDefinition, 
                    aheadEntity, new OffsetEntry(0.0), new TaperDefinition(), aheadTransitionDefinition,
                    new OptionEntry<TransitionSector>(sector), new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None),
                    linearEntityFactory, constrainedPointFactory);

                // check if the arc is accurate
                IntervalDefinitionRule aheadIntervalDefinitionRule = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                IntervalDefinitionRule backIntervalDefinitionRule = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);

                if (aheadIntervalDefinitionRule == null && backIntervalDefinitionRule == null)
                    {
                    // invalid rule
                    pi.TransitionRule = null;
                    }

                // The sector points are the neighbouring PIs, so the chosen sector follows them
                // when they move.
                if (pi.TransitionRule != null)
                    pi.TransitionRule.SetSectorPoints(prevPi.PointEntry, nextPi.PointEntry);
                }
            else
                {
                pi.TransitionRule.SetRadius(radius);
                pi.TransitionRule.TransitionSector = new OptionEntry<TransitionSector>(sector);
                pi.TransitionRule.SetSectorPoints(prevPi.PointEntry, nextPi.PointEntry);
                pi.TransitionRule.SetBackElement(backEntity);
                pi.TransitionRule.SetAheadElement(aheadEntity);
                pi.TransitionRule.SetAheadTransitionDefinition(aheadTransitionDefinition);
                pi.TransitionRule.SetBackTransitionDefinition(backTransitionDefinition);

                // check if the arc is accurate
                IntervalDefinitionRule aheadIntervalDefinitionRule = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                IntervalDefinitionRule backIntervalDefinitionRule = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);

                if (aheadIntervalDefinitionRule == null && backIntervalDefinitionRule == null)
                    {
                    // The rejected arc's entity is deleted before the rule is dropped, so that it
                    // is not left in the model.
                    if (pi.TransitionRule.TargetLinearEntity != null)
                        {
                        objectspace.MarkForDeletion(pi.TransitionRule.TargetLinearEntity);
                        objectspace.PersistChanges(pi.TransitionRule.TargetLinearEntity);
                        }

                    // invalid rule
                    pi.TransitionRule = null;
                    }
                }

            // Only a valid, still-present rule is persisted.
            if (pi.TransitionRule != null)
                objectspace.PersistChanges(pi.TransitionRule);
            }

        /// <summary>
        /// The segment is updated before the fillet, because the fillet reads the segment's target
        /// entity.
        /// </summary>
        internal void UpdateRules(int index)
            {
            this.UpdateLineToPntRule(index);
            this.UpdateTransitionRule(index);
            }

        /// <summary>
        /// Re-points pi's segment from the previous PI (or from itself at index 0) to pi. The
        /// existing rule object is kept.
        /// </summary>
        internal void UpdateLineToPntRule(int index)
            {
            PIHelper pi = SortedPIsList[index] as PIHelper;

            if (pi.LineSegmentRule == null)
                return;

            PointEntry backEntry = (pi.PointEntry.ShallowCopy() as PointEntry);
            PointEntry aheadEntry = (pi.PointEntry.ShallowCopy() as PointEntry);

            if (index > 0)
                {
                PIHelper prevPi = SortedPIsList[index - 1] as PIHelper;
                backEntry = (prevPi.PointEntry.ShallowCopy() as PointEntry);
                }

            SegmentDefinition lineRule = new SegmentDefinition();
            lineRule.SetStartPositionByPoint(backEntry);
            lineRule.SetEndPositionByPoint(aheadEntry);

            pi.LineSegmentRule.SetSegmentDefinition(lineRule);
            }

        internal void UpdateTransitionRule(int index)
            {
            PIHelper pi = SortedPIsList[index] as PIHelper;

            if (pi.TransitionRule == null)
                return;

            // Index 0 has no previous PI and the last index has no next PI.
            if (index >= PICount - 1 || index < 1)
                return; // the first and last points can't have corner cutts

            DPoint3d nearPoint = pi.PointEntry.PointElement.Coordinates;
            LinearEntity2d backEntity = pi.LineSegmentRule.TargetLinearEntity;
            LinearEntity2d aheadEntity = pi.LineSegmentRule.TargetLinearEntity;
            TransitionSector sector = TransitionSector.Inside;

            PIHelper prevPi = SortedPIsList[index - 1] as PIHelper;
            PIHelper nextPi = SortedPIsList[index + 1] as PIHelper;
            aheadEntity = nextPi.LineSegmentRule.TargetLinearEntity;

            LinearElement segment = new Bentley.RalmeNo.LinearGeometry.Line(prevPi.PointEntry.PointElement.Coordinates, nextPi.PointEntry.PointElement.Coordinates);
            // Recomputes the chord midpoint between the neighbours so the sector follows moved
            // PIs. The radius is not changed here.
            nearPoint = segment.GetPointAtDistanceOffset(segment.Length / 2.0, 0.0).Coordinates;
            TLCLTFromAnyToAnyConstructor lct = new TLCLTFromAnyToAnyConstructor(backEntity.BaseGeometry, aheadEntity.BaseGeometry, true);
            lct.NearPoint = nearPoint;
            
            sector = lct.GetNearPointSector(false, nearPoint);
            pi.TransitionRule.TransitionSector = new OptionEntry<TransitionSector>(sector);
            pi.TransitionRule.SetBackElement(backEntity);
            pi.TransitionRule.SetAheadElement(aheadEntity);
            }

        /// <summary>
        /// Gets or sets the ComplexLinElemToLinearEntity2dRule constructed by this ComplexPIHelper
        /// </summary>
        public ComplexLinElemToLinearEntity2dRule ComplexLinElemToLinearEntity2dRule
            {
            get { return m_complexLinElemToLinearEntity2dRule; }
            set { m_complexLinElemToLinearEntity2dRule = value; }
            }

        /// <summary>
        /// Gets the number of PIs in the architectural definition of the complexly geometric alignment.
        /// </summary>
        public int PICount
            {
            get
                {
                // An empty list gives 0, as does a null list.
                if (SortedPIsList == null)
                    return 0;

                return SortedPIsList.Count;
                }

            }

        /// <summary>
        /// Gets the complete ordered list of PI HELPER these form the nexus of the architecture of the
        /// derived complexly geometric linear entities  (aka "Piped Alignment").
        /// </summary>
        public System.Collections.IList SortedPIsList
            {
            get { return this.PiList; }
            }

        /// <summary>
        /// Gets the PiHelper object associated with a specific index.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public PIHelper GetPI(int index)
            {
            return SortedPIsList[index] as PIHelper;
            }

        /// <summary>
        /// Construct a new ComplexLinElemToLinearEntity2dRule, if one exists replace it and return
        /// a reference to the newly provisioned rule.
        /// </summary>
        /// <param name="exist"></param>
        /// <param name="factory"></param>
        /// <returns></returns>
        public ComplexLinElemToLinearEntity2dRule ConstructComplexLinElemToLinearEntity2dRule(ComplexLinElemToLinearEntity2dRule exist, ILinearEntity2dFactory factory)
            {
            DirectionLinearEntityPairSet lpList = new DirectionLinearEntityPairSet();
            // A single PI defines no segment, so there is nothing to assemble.
            if (PICount <= 1)
                return null;

            // Two PIs form one straight segment with no interior PI, so no fillet is considered.
            if (PICount == 2)
                {
                // straight line segment
                List<LinearEntity2dInPlan> entities = new List<LinearEntity2dInPlan>(1);
                List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>(1);

                PIHelper pi = SortedPIsList[1] as PIHelper;
                entities.Add(pi.LineSegmentRule.TargetLinearEntity as LinearEntity2dInPlan);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);

                return new ComplexLinElemToLinearEntity2dRule(m_model, entities, directions, factory);
                }

            // Starts at 1 because PI 0 holds only the zero-length construction segment.
            for (int index = 1; index < SortedPIsList.Count; index++)
                {
                PIHelper pi = SortedPIsList[index] as PIHelper;

                LinearEntity2d line = pi.LineSegmentRule.TargetLinearEntity;
                LinearElement lineElement = line.BaseGeometry;
                // Segments of about zero length (closer than 1e-10) are skipped. Their PI's fillet
                // is skipped with them.
                if (lineElement != null && lineElement.Length > 0.0000000001)
                    {
                    lpList.Add(new DirectionLinearEntityPair(ComplexRuleEntry.DirectionEnum.Forward, line));

                    // Only interior PIs can carry a fillet, so the last segment is appended
                    // without one.
                    if (index > 0 && index < SortedPIsList.Count - 1)
                        {
                        if (pi.TransitionRule != null && pi.TransitionRule.TargetLinearEntity != null)
                            lpList.Add(new DirectionLinearEntityPair(ComplexRuleEntry.DirectionEnum.Forward, pi.TransitionRule.TargetLinearEntity));
                        }
                    }
                }

            ComplexLinElemToLinearEntity2dRule cellr;
            // Reusing the existing rule keeps the same complex entity, so whatever refers to it
            // sees the rebuilt member list.
            if (exist == null)
                {
                // build new rule
                cellr = new ComplexLinElemToLinearEntity2dRule(m_model, lpList, factory);
                }
            else
                {
                // build on the existing rule
                exist.SetLinearEntity2dInPlan(lpList);
                cellr = exist;
                }

            return cellr;
            }

        /// <summary>
        /// Holds the PIHelper objects in alignment order. The position in this list is the index
        /// used by every method in this class.
        /// </summary>
        internal System.Collections.IList PiList
            {
            get { return m_piList; }
            set { m_piList = value; }
            }
        }
    }
