using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

using Bentley.GeometryNET;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects.General;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.CadSystem.Interfaces;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class represents an EnhancedRule which is used to apply the single internal station equation behavior to the station values
    /// on the target alignment after processing the geometry from the source alignment with the filletes applied on the target alignment.
    /// </summary>
    public class SingleInternalStationEquationRule : EnhancedRule
    {
        #region Constructors/Destructor
        /// <summary>
        /// protected default constructor used to create the class by reflection.
        /// </summary>
        protected SingleInternalStationEquationRule() : base() { }

        /// <summary>
        /// Creates an empty rule.
        /// </summary>
        /// <returns></returns>
        internal static SingleInternalStationEquationRule Create()
        {
            return new SingleInternalStationEquationRule();
        }

        /// <summary>
        /// Cap on fillet pairs per rule. Target tags start at 100, so source tags must stay in
        /// 0..99 to keep the two ranges from overlapping.
        /// </summary>
        private const int MAXNUM = 99;

        private StationingEntity.StationingMethodEnum m_stationMethod;

        /// <summary>
        /// Constructor <see cref="SingleInternalStationEquationRule" />
        /// </summary>
        /// <param name="civilModel">current model</param>
        /// <param name="stationMethod">station method id for source alignment</param>
        /// <param name="sourceElement">the source element, maybe of <see cref="LinearEntity2dInPlan"/> or <see cref="LinearEntity3dInPlan"/> type</param>
        /// <param name="targetElement">the target element, maybe of <see cref="LinearEntity2dInPlan"/> or <see cref="LinearEntity3dInPlan"/> type</param>
        /// <param name="sourceFilletElements">the source fillet elements, maybe of <see cref="LinearEntity2dInPlan"/> or <see cref="LinearEntity3dInPlan"/> type</param>
        /// <param name="targetFilletElements">the target element, maybe of <see cref="LinearEntity2dInPlan"/> or <see cref="LinearEntity3dInPlan"/> type</param>
        public SingleInternalStationEquationRule(CivilModel civilModel, StationingEntity.StationingMethodEnum stationMethod,
            LinearEntity2dInPlan sourceElement, LinearEntity2dInPlan targetElement,
            IList sourceFilletElements, IList targetFilletElements)
            : base(civilModel)
        {
            //member variable
            m_stationMethod = stationMethod;

            //Connect rule to the source element
            AddNotMandatoryReferenceEntity((uint)ReferenceTags.SourceFillet, sourceElement, false);

            // Source fillets get tags 1, 2, 3, ... above the SourceFillet base of 0. Items that
            // are not LinearEntity2dInPlan are skipped and use up no tag, so tags stay
            // consecutive.
            LinearEntity2dInPlan element = null;
            uint index = 1;
            foreach (var sourceFillet in sourceFilletElements)
            {
                element = sourceFillet as LinearEntity2dInPlan;
                if (element != null)
                {
                    AddNotMandatoryReferenceEntity((uint)ReferenceTags.SourceFillet + index, element, false);
                    index++;
                }
            }

            //Connect rule to the target element
            AddMandatoryReferenceEntity((uint)ReferenceTags.TargetFillet, targetElement);

            // Target fillets get tags 101, 102, ... above the TargetFillet base of 100. The same
            // counting as the source list keeps the nth source tag paired with the nth target tag.
            index = 1;
            foreach (var targetFillet in targetFilletElements)
            {
                element = targetFillet as LinearEntity2dInPlan;
                if (element != null)
                {
                    AddMandatoryReferenceEntity((uint)ReferenceTags.TargetFillet + index, element);
                    index++;
                }
            }
        }
        #endregion Constructors/Destructor

        #region Property

        /// <summary>
        /// Property for getting source alignment
        /// </summary>
        public LinearEntity2dInPlan SourceAlignment
        {
            // The source alignment and the source fillets share the not-mandatory reference set,
            // and tag 0 tells the alignment apart.
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTags.SourceFillet); }
        }

        /// <summary>
        /// Property for getting target alignment
        /// </summary>
        public LinearEntity2dInPlan TargetAlignment
        {
            // The target alignment is the mandatory reference with tag 100.
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTags.TargetFillet); }
        }

        /// <summary>
        /// Property for getting all source fillet elements
        /// </summary>
        public IList SourceFilletElements
        {
            get
            {
                // The list holds every not-mandatory reference except the source alignment. Order
                // follows the reference enumeration, not the tag.
                IList sourceFilletElements = new ArrayList();
                IEnumerable<Entity> entities = GetNotMandatoryReferencedEntities();
                foreach (Entity entity in entities)
                {
                    if (entity != SourceAlignment)
                    {
                        sourceFilletElements.Add(entity);
                    }
                }
                return sourceFilletElements;
            }
        }

        /// <summary>
        /// Property for getting all target fillet elements
        /// </summary>
        public IList TargetFilletElements
        {
            get
            {
                // The list holds every mandatory reference except the target alignment.
                IList targetFilletElements = new ArrayList();
                IEnumerable<Entity> entities = GetMandatoryReferencedEntities();
                foreach (Entity entity in entities)
                {
                    if (entity != TargetAlignment)
                    {
                        targetFilletElements.Add(entity);
                    }
                }
                return targetFilletElements;
            }
        }

        /// <summary>
        /// The bases are 100 apart. A source fillet at tag n pairs with a target fillet at tag 100
        /// + n, and MAXNUM keeps n below 100.
        /// </summary>
        private enum ReferenceTags : int
        {
            SourceFillet = 0,
            TargetFillet = 100,
        }

        #endregion Property

        #region Auto Update Machinery
        /// <summary>
        /// Generate model integrity report for this rule.
        /// </summary>
        /// <param name="report">incoming CheckItemCollection</param>
        /// <returns> integrity report</returns>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        /// <summary>
        /// Determines if the rule has to be evaluated because of the change information.
        /// By default the rule is evaluated for any change to a reference entity.
        /// </summary>
        /// <param name="changeInfo">An ObjectChangeInfo object representing the change information for an object.</param>
        /// <returns>True if the evaluation is affected by the change and the rule has to be evaluated.</returns>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            // Changes to entities this rule does not reference never trigger it.
            if (!base.HasImpact(changeInfo))
            {
                return false;
            }

            // At most one of these casts succeeds, depending on the type of the changed object.
            InternalStationEquation equation = changeInfo.CLRObject as InternalStationEquation;
            LinearEntity2dInPlan linearEntity2dInPlan = changeInfo.CLRObject as LinearEntity2dInPlan;
            if (null != equation)
            {
                // The rule writes internal equations on the target alignment itself. Reacting to
                // those edits would make it evaluate again on its own output.
                if (equation.ParentStationEntity.LinearEntity == TargetAlignment)
                    return false;
            }
            else if (linearEntity2dInPlan == TargetAlignment)
            {
                // Stationing changes embedded in the target alignment are also this rule's own
                // writes and are ignored. Any other change to the target geometry triggers
                // evaluation.
                if (null != changeInfo.EmbeddedObjectChange && null != (changeInfo.EmbeddedObjectChange.CLRObject as StationingEntity))
                    return false;
                return true;
            }

            return true;
        }

        /// <summary>
        /// Returns the evaluation mode.  The rule is evaluated in the post processing.
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            // The rule runs after the other rules, so the fillet geometry on both alignments is
            // already final when lengths and end points are read.
            get { return EvaluationMode.PostProcessing; }
        }

        /// <summary>
        /// Evaluate the rule by extracting station equations from the source alignment
        /// and calculating internal station equations on the target alignment.
        /// </summary>
        /// <param name="objectSpace">Object space in which the object reside.</param>
        /// <param name="changeEvents">Changed events since last evaluation.</param>
        /// <param name="info">dependency info related to the dependency cycle info</param>
        /// <returns></returns>
        protected override RuleEvaluationReport Evaluate(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents,
            DependencyCycleInfo info)
        {
            // The boolean result is ignored. The report says Evaluated even when nothing was
            // written.
            CreateInternalStations(objectSpace);
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        #endregion Auto Update Machinery

        #region Internal Methods
        /// <summary>
        /// Calculates internal station equations for the target alignments and internal station equations and add them to
        /// the station entity.
        /// </summary>
        /// <param name="objectSpace"><see cref="IObjectTracker"/></param>
        /// <returns>true if internal station created successfule, otherwise return false</returns>
        private bool CreateInternalStations(IObjectTracker objectSpace)
        {
            // Each property call searches the references, so both alignments are read once here.
            LinearEntity2dInPlan sourceAlignment = SourceAlignment;
            LinearEntity2dInPlan targetAlignment = TargetAlignment;

            //Get complex geometry rules on the source and target alignments
            ComplexLinElemToLinearEntity2dRule sourceGeometricRule = sourceAlignment.GeometricRule as ComplexLinElemToLinearEntity2dRule;
            ComplexLinElemToLinearEntity2dRule targetGeometricRule = targetAlignment.GeometricRule as ComplexLinElemToLinearEntity2dRule;
            // Both alignments must be built by complex rules, because the fillet rules are found
            // through their member entities.
            if ((null == sourceGeometricRule) || (null == targetGeometricRule))
            {
                // Nothing is removed or written on this path, so existing equations are left as
                // they are.
                return false;//Not proper alignments
            }

            //Get fillet rules (exclude spiral rule)  on the source and target alignments
            IList<FilletRule> sourceFilletRules = new List<FilletRule>();
            IList<FilletRule> targetFilletRules = new List<FilletRule>();
            IList<FilletRule> sourceFilletElementRules = new List<FilletRule>();
            IList<FilletRule> targetFilletElementRules = new List<FilletRule>();

            foreach (var linearEntity in sourceGeometricRule.LinearEntity2dInPlanList)
            {
                // This cast assumes every member entity is a LinearEntity2dInPlan. Members built
                // by other rules, such as spirals, give a null rule and are skipped.
                FilletRule rule = (linearEntity as LinearEntity2dInPlan).GeometricRule as FilletRule;
                if (rule != null)
                    sourceFilletRules.Add(rule);
            }

            // Fillet rules are collected in the order of the rule's own fillet references. Pairing
            // relies on the source and target lists having the same order.
            foreach (var linearEntity in this.SourceFilletElements)
            {
                foreach (var filletRule in sourceFilletRules)
                {
                    if (filletRule.TargetLinearEntity == linearEntity)
                    {
                        sourceFilletElementRules.Add(filletRule);
                    }
                }
            }

            // Target fillet rules are collected the same way as the source ones.
            foreach (var linearEntity in targetGeometricRule.LinearEntity2dInPlanList)
            {
                FilletRule rule = linearEntity.GeometricRule as FilletRule;
                if (rule != null)
                    targetFilletRules.Add(rule);
            }

            foreach (var linearEntity in this.TargetFilletElements)
            {
                foreach (var filletRule in targetFilletRules)
                {
                    if (filletRule.TargetLinearEntity == linearEntity)
                    {
                        targetFilletElementRules.Add(filletRule);
                    }
                }
            }

            // Pairing is done by index, so unequal counts stop the rule before any existing
            // equations are removed.
            if (sourceFilletElementRules.Count != targetFilletElementRules.Count)
            {
                return false;
            }

            StationingEntity targetStationEntity = targetAlignment.StationingEntity;
            if (null == targetStationEntity)
            {
                //Add Stationing entity to the target alignment
                targetAlignment.AddStationing(m_stationMethod);
                targetStationEntity = targetAlignment.StationingEntity;
            }
            else
            {
                //Remove existing internal station equations
                if (targetStationEntity.StationEquationCount > 0)
                {
                    // Removal walks backward so each removal leaves the lower indices unchanged.
                    // Only internal equations are removed; other equations are kept.
                    for (int i = targetStationEntity.StationEquationCount - 1; i >= 0; --i)
                    {
                        if (targetStationEntity.GetStationEquation(i) is InternalStationEquation)
                            targetStationEntity.RemoveStationEquation(i);
                    }
                    // The removals are persisted before new equations are added.
                    objectSpace.PersistChanges(targetStationEntity);
                }
            }

            //Calculate internal station values and set them to corresponding internal station equations
            int sourceTag = 0;
            // targetTag counts only the equations actually added, while sourceTag moves forward
            // for every pair, including ones whose station string fails.
            int targetTag = 0;
            foreach (var item in targetFilletElementRules)
            {
                double sourceLength = sourceFilletElementRules[sourceTag].TargetLinearEntity.Geometry.Length;

                // The length difference of the pair. For example, a target fillet of 120.0 against
                // a source fillet of 100.0 gives 20.0.
                double newDistance = item.TargetLinearEntity.Geometry.Length - sourceLength;

                var PI = InternalStationEquationHelper.GetPI(item);

                Bentley.GeometryNET.DPoint3d endPoint = item.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
                // This is where the target fillet ends, measured along the target alignment. The
                // equation is placed here.
                double projection = targetAlignment.BaseGeometry.ProjectPointOnPerpendicular(endPoint).DistanceAlong;

                endPoint = sourceFilletElementRules[sourceTag].TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
                // The station of the matching source fillet end, measured along the source
                // alignment, gives the label text.
                double pos = sourceAlignment.BaseGeometry.ProjectPointOnPerpendicular(endPoint).DistanceAlong;

                string equationString;
                // The source station is formatted to 4 decimals in the source alignment's
                // stationing. If formatting fails, this pair gets no equation.
                if (InternalStationEquationHelper.ConvertDistanceToStationString(sourceAlignment, pos,
                    4, out equationString))
                {
                    InternalStationEquationHelper.AddInternalStation(equationString, projection, targetStationEntity,
                        PI, newDistance, targetTag);
                    ++targetTag;
                }
                ++sourceTag;
            }
            //Persist internal station equations
            objectSpace.PersistChanges(targetStationEntity);

            return true;

        }

        #endregion Internal Methods

        /// <summary>
        /// get next available tag from fillet list
        /// </summary>
        /// <param name="elementList">incoming fillet list</param>
        /// <returns>next available tag number</returns>
        private int GetNextReferenceTag(IList elementList)
        {
            // Returns the lowest gap in the tags of the listed entities, or the largest tag plus 1
            // when there is no gap. For example, tags 101, 102 and 104 give 103.
            LinearEntity2dInPlan element = null;
            List<int> tagNumberList = new List<int>();
            int tag = -1;
            bool find = false;
            foreach (var ele in elementList)
            {
                element = ele as LinearEntity2dInPlan;
                if (element != null)
                {
                    tag = GetTagFromReferenceEntity(element);
                    tagNumberList.Add(tag);
                }
            }

            // Sorting lets the gap search look only at neighbouring tags.
            tagNumberList.Sort();
            //Check the gap in tag list
            for (int i = 0; i < tagNumberList.Count - 1; i++)
            {
                if (tagNumberList[i + 1] - tagNumberList[i] > 1)
                {
                    tag = tagNumberList[i] + 1;
                    find = true;
                    break;
                }
            }
            //Compute tag number as the max value +1 from the tag list
            if (!find)
            {
                // An empty list has no tag yet, so the first tag above the target base is used.
                if (tagNumberList.Count == 0)
                    tag = (int)ReferenceTags.TargetFillet + 1;
                else
                    tag = tagNumberList[tagNumberList.Count - 1] + 1;
            }

            return tag;
        }

        /// <summary>
        /// update source and target fillet elements from the code or the UI
        /// Note: here must be a equal number between incoming lists.
        /// </summary>
        /// <param name="sourceElements">source fillet list</param>
        /// <param name="targetElements">target fillet list</param>
        /// <returns>true if update successfuly, otherwise return false</returns>
        public bool UpdateFilletElements(IList sourceElements, IList targetElements)
        {
            // The local names are swapped. This list holds the target fillets and the next one
            // holds the source fillets, and each new target is compared against the target
            // fillets.
            IList sourceFilletElemList = TargetFilletElements;  //target alignment's fillet elements
            IList targetFilletElemList = SourceFilletElements; //source alignement's fillet elements
            // Counts the existing target fillets plus all incoming ones, including any that
            // already exist and would only be replaced. This keeps tags below the 100 offset.
            if (sourceFilletElemList.Count + targetElements.Count > MAXNUM)
            {
                Debug.Fail("Maximum is 99 for fillet elements in single IS rule.");
                return false;
            }
            LinearEntity2dInPlan trgElement = null;
            LinearEntity2dInPlan srcElement = null;
            for (int i = 0; i < targetElements.Count; ++i)
            {
                trgElement = targetElements[i] as LinearEntity2dInPlan;
                if (trgElement != null)
                {
                    bool contained = false;
                    for (int j = 0; j < sourceFilletElemList.Count; ++j)
                    {
                        if (sourceFilletElemList[j] == trgElement)
                        {
                            contained = true;
                            // The source fillet at the same list index is taken as the partner.
                            // This depends on both reference lists coming back in matching order.
                            Entity srcEle = targetFilletElemList[j] as Entity;
                            int tag = GetTagFromReferenceEntity(srcEle);
                            srcElement = sourceElements[i] as LinearEntity2dInPlan;
                            //Replace the source element by the new one
                            RemoveReferenceEntity((uint)tag, srcEle);
                            AddNotMandatoryReferenceEntity((uint)tag, srcElement, false);
                            break;
                        }
                    }
                    if (!contained)
                    {
                        //Compute target element tag and add it to target fillet
                        int trgTag = GetNextReferenceTag(sourceFilletElemList);
                        AddMandatoryReferenceEntity((uint)trgTag, trgElement);
                        srcElement = sourceElements[i] as LinearEntity2dInPlan;
                        //Compute source element tag and add it to source fillet
                        AddNotMandatoryReferenceEntity((uint)(trgTag - (int)ReferenceTags.TargetFillet), srcElement, false);
                        sourceFilletElemList.Add(trgElement);
                        targetFilletElemList.Add(srcElement);
                    }
                }
            }

            return true;
        }
    }
}
