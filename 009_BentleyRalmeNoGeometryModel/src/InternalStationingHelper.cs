/*
 * Copies the stationing of a source alignment onto a target alignment and then adds one internal
 * station equation for each pair of fillets the two alignments share. InternalStationEquationRule
 * holds both alignments as mandatory references and does its work when the rule framework
 * evaluates it. Evaluation runs in two steps. First it resets the target's start values and
 * ordinary station equations from the source. Then it pairs the fillets of both alignments by
 * their order. For each pair it uses InternalStationEquationHelper to find the target fillet's PI,
 * to turn the source fillet's end into a chord-definition station string, and to add the equation.
 * HasImpact screens out changes to the target's own stationing, so the rule's writes do not
 * re-trigger it.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Helper class for internal stationing
    /// </summary>
    public class InternalStationEquationHelper
    {

        /// <summary>
        /// Gets the point of intersection for the fillet
        /// </summary>
        /// <param name="filletRule">Fillet rule</param>
        /// <returns>DPoint3d of Pi</returns>
        public static DPoint3d GetPI(FilletRule filletRule)
        {
            // Both elements come from the fillet rule's back and ahead entities, using their
            // BaseGeometry.
            LinearElement backElement = filletRule.BackElement.BaseGeometry;
            LinearElement aheadElement = filletRule.AheadElement.BaseGeometry;            

            // The intersection is taken between the extended elements rather than the raw ones, so
            // a PI that lies past the ends of the tangent segments can still be found.
            LinearElement back = Helpers.ExtendElement(backElement);
            LinearElement ahead = Helpers.ExtendElement(aheadElement);

            LinearIntersectionCollection lic = back.Intersect(ahead);
            DPoint3d pt;
            // Only the first intersection is used. When none is found, DPoint3d.Zero is returned,
            // and callers cannot tell that case apart from a real PI at the origin.
            if (lic.Count > 0)
            {
                pt = lic.Item(0).PointOn1.Coordinates;
            }
            else
            {
                pt = DPoint3d.Zero;
            }            
            return pt;
        }


        /// <summary>
        /// Parses AheadStation according to the stationing method and adds an internal equation at
        /// the distance BackStation, which is a distance along the alignment and not a station. It
        /// always returns true.
        /// </summary>
        public static bool AddInternalStation(string AheadStation,double BackStation, StationingEntity stationingElement, DPoint3d piPosition, double delta, int suffixIndex)
        {
            double backStation = BackStation;
            double aheadStation = 0;
            string backsuffix = "";
            // Uses the same provider key as ConvertDistanceToStationString, so the string parsed
            // here comes from the same provider that formatted it.
            IStationFormattingProvider formattingprovider = (FormattingProvidersManager.Instance)["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"] as IStationFormattingProvider;
            double newStartDistance;
            int ord1 = 0;
            // With the name-index method, an empty parsed suffix becomes "A", and then suffixIndex
            // + 1 and "K" are appended. For example, suffixIndex 0 with no suffix gives "A1K", and
            // a parsed "B" with suffixIndex 2 gives "B3K". With the other method, backsuffix stays
            // empty.
            if (stationingElement.StationingMethod == StationingEntity.StationingMethodEnum.StationNameIndex)
            {
                formattingprovider.StringToStationByName(out aheadStation, out backsuffix, AheadStation, stationingElement.Stationing);
                if (backsuffix.Length == 0)
                {
                    backsuffix = "A"; // Assuming back station is already present
                }
                backsuffix = backsuffix + (suffixIndex + 1).ToString();
                backsuffix = backsuffix + "K";
            }
            else
            {
                formattingprovider.StringToStationByIndex(out aheadStation, out ord1, AheadStation, stationingElement.Stationing);
            }
            // The parsed ahead value goes through Helpers.AdjustForUnitLengthStationing before it
            // is stored.
            aheadStation = Helpers.AdjustForUnitLengthStationing(aheadStation, false);
            newStartDistance = backStation;
            DistanceAlongEntry distanceEntry = DistanceAlongEntry.CreateForUI(newStartDistance);
            // The equation is placed at the back distance, carries the parsed ahead station, and
            // also stores the PI and the length difference delta.
            stationingElement.AddInternalStationEquation(distanceEntry, aheadStation, backsuffix, piPosition, delta);            
            return true;
        }
        /// <summary>
        /// Returns station value for current distance on alignment
        /// </summary>
        /// <param name="lEntity"> Alignment element</param>
        /// <param name="distance">Distance value</param>
        /// <param name="format">Desired format</param>
        /// <param name="str">Station value</param>
        /// <returns>Station value in String format</returns>
        public static bool ConvertDistanceToStationString(LinearEntity2dInPlan lEntity, double distance, int format, out string str)
        {
            // The result is false, with an empty string, unless the format is ChordDefinition and
            // the alignment has a StationingEntity.
            str = "";
            if (format == (int)StationFormat.ChordDefinition)
            {
                LinearEntity2dInPlan horizontalAlignment = lEntity;
                if (horizontalAlignment != null)
                {
                    if (horizontalAlignment.StationingEntity != null)
                    {
                        Stationing Stationing = horizontalAlignment.StationingEntity.Stationing;
                        // The distance is converted to its chord-definition equivalent before
                        // formatting, so the returned text reflects chord-definition stationing.
                        distance = Helpers.ConvertToChordDefinition(horizontalAlignment, distance);
                        // Get the string station corresponding to the distance
                        str = (FormattingProvidersManager.Instance)["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"].FormatValue(distance, Stationing);
                        return true;
                    }
                }
            }
            return false;
        }
    }

    /// <summary>
    /// Rule that keeps a target alignment's stationing in step with a source alignment and marks
    /// each fillet pair with an internal station equation.
    /// </summary>
    public class InternalStationEquationRule : EnhancedRule
    {        
        #region Fields
        /// <summary>
        /// These values are the keys under which the two mandatory references are stored, so they
        /// must not change.
        /// </summary>
        private enum ReferenceTag
        {
            SourceAlignment = 0,
            TargetAlignment = 1,
        }
        /// <summary>
        /// Set by the constructor. CopyExistingStations replaces it with the target's own method
        /// when the target already has stationing. It is used whenever new stationing has to be
        /// created.
        /// </summary>
        StationingEntity.StationingMethodEnum m_stationMethod;
        #endregion Fields

         #region Construction
        // Protected ctor for ObjectInstantiator
        /// <summary>
        /// Constructor.
        /// Protected as part of the strongly typed construction pattern.
        /// </summary>
        protected InternalStationEquationRule()
        {
        }
        /// <summary>
        /// Should not be called by clients. Used by framework only as part of a strongly-typed
        /// instantiation pattern.
        /// </summary>
        /// <returns>The newly created object.</returns>
        /// <remarks>Clients should use the constructor for a strongly typed object instance.</remarks>
        internal static InternalStationEquationRule Create()
        {
            return new InternalStationEquationRule();
        }
         #endregion Construction

         #region Misc
        public InternalStationEquationRule(CivilModel civilModel, StationingEntity.StationingMethodEnum stationMethod, LinearEntity2dInPlan sourceElement, LinearEntity2dInPlan targetElement ) : base(civilModel)
        {
            m_stationMethod = stationMethod;
            // Both alignments are mandatory references, so the framework links this rule to
            // changes in either one.
            AddMandatoryReferenceEntity((uint)ReferenceTag.SourceAlignment, sourceElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.TargetAlignment, targetElement);
                
            }
         #endregion Misc

         #region Accessors
         /// <summary>
         /// Returns the Source alignment.
         /// </summary>
         public LinearEntity2dInPlan SourceAlignment
         {
             get
             {
                 return base.GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.SourceAlignment);
             }
         }
        /// <summary>
        /// Returns the Target alignment.
        /// </summary>
        public LinearEntity2dInPlan TargetAlignment
        {
            get
            {
                return base.GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.TargetAlignment);
            }
        }
        #endregion Accessors

         #region Check Integrity
        /// <summary>
        /// Adds nothing to the report and does not call the base check.
        /// </summary>
        protected override void  CheckIntegrity(ModelIntegrityReport report)
        {
       
        }
        #endregion Check Integrity

        #region On Evaluation
        /// <summary>
        /// Only changes the base class accepts are considered. Changes to internal equations
        /// belonging to the target's stationing, and changes to the target whose embedded change is
        /// a StationingEntity, return false, which keeps the rule's own output from firing it
        /// again. Every other accepted change returns true.
        /// </summary>
        protected override bool HasImpact( Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo )
        {
            if (base.HasImpact(changeInfo))
            {
                InternalStationEquation internalStationEquation = changeInfo.CLRObject as InternalStationEquation;
                LinearEntity2dInPlan linearEntity = changeInfo.CLRObject as LinearEntity2dInPlan;
                if (internalStationEquation != null )
                {
                    //When Target alignment stationEquations changes, do not fire the entity information
                    if (internalStationEquation.ParentStationEntity.LinearEntity == TargetAlignment)
                    {
                        return false;
                    }
                }
                else if (linearEntity == TargetAlignment)
                {
                    if (changeInfo.EmbeddedObjectChange != null )
                    {
                        if (changeInfo.EmbeddedObjectChange.CLRObject as StationingEntity != null)
                        {
                            return false;
                        }
                    }
                    return true;
                }
                return true;
            }            
            return false;
        }

         public override EvaluationMode EvaluationMode
        {
            get 
            {
                // Final mode means this rule is evaluated in the framework's final evaluation
                // pass.
                return EvaluationMode.Final;
            }
        }        

        protected override RuleEvaluationReport Evaluate(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents, Bentley.RalmeNo.Objects.DependencyCycleInfo info)
        {
            // The results of copying and creating are discarded, and an empty report is returned
            // whether or not they succeed.
            CopyAndCreateStations(objectSpace);
            return new RuleEvaluationReport();
        }
         #endregion On Evaluation

         #region Misc       
        private bool CopyAndCreateStations(Bentley.RalmeNo.Objects.IObjectTracker objectSpace)
        {
            // Copying has to come first. CopyExistingStations clears the target's equations before
            // CreateInternalStations adds new ones, so repeated evaluations start from the
            // source's equations.
            if(!CopyExistingStations(objectSpace))
            {
                return false;
            }

            if (!CreateInternalStations(objectSpace))
            {
                return false;
            }
            return true;
        }

        private bool CopyExistingStations(Bentley.RalmeNo.Objects.IObjectTracker objectSpace)
        {
            //Fetch the Source HorizontalAlignment
            LinearEntity2dInPlan sourceHorizontalAligmanent = SourceAlignment;
            LinearEntity2dInPlan targetHorizontalAligmanent = TargetAlignment;
            StationingEntity sourceStationingEntity = sourceHorizontalAligmanent.StationingEntity;
            // Without source stationing nothing is copied, but it still returns true, so
            // CreateInternalStations runs anyway.
            if (sourceStationingEntity == null)
            {
                return true;
            }

            StationingEntity targetStationingEntity = targetHorizontalAligmanent.StationingEntity;
            if (targetStationingEntity == null)
            {
                //Alignment do not contain the StationingEntity hence create new StationingEntity.
                targetHorizontalAligmanent.AddStationing(sourceStationingEntity.StationRule.StartDistanceEntry, sourceStationingEntity.StationRule.StartStationEntry, m_stationMethod);
                targetStationingEntity = targetHorizontalAligmanent.StationingEntity;
            }
            else
            {// Remove Existing StationEquation in target horizontal alignmanent    
                // An existing target keeps its own stationing method, and later equations use that
                // method too.
                m_stationMethod = targetStationingEntity.StationingMethod;
                if (targetStationingEntity.StationEquationCount > 0)
                {
                    // Removing from the last index down keeps the indices that are still to be
                    // removed valid.
                    for (int i = targetStationingEntity.StationEquationCount - 1; i >= 0; i--)
                    {
                        targetStationingEntity.RemoveStationEquation(i);
                    }
                    objectSpace.PersistChanges(targetStationingEntity);
                }
                // Only the values are copied, so the target keeps its own entry objects.
                targetStationingEntity.StationRule.StartDistanceEntry.Value = sourceStationingEntity.StationRule.StartDistanceEntry.Value;
                targetStationingEntity.StationRule.StartStationEntry.Value = sourceStationingEntity.StationRule.StartStationEntry.Value;
                objectSpace.PersistChanges(targetStationingEntity);
            }
            for (int index = 0; index < sourceStationingEntity.StationEquationCount; index++)
            {
                StationEquation sourceStationEquation = sourceStationingEntity.GetStationEquation(index);
                // Internal equations are skipped because CreateInternalStations rebuilds them.
                // Ordinary ones get a deep copy of their distance entry, so the target never
                // shares the source's entry object.
                if (sourceStationEquation is InternalStationEquation)
                {
                    continue;
                }
                DistanceAlongEntry sourceDistanceAlongEntry = (sourceStationEquation.DistanceAlongEntryReference.DeepCopy() as DistanceAlongEntry);
                targetStationingEntity.AddStationEquation(sourceDistanceAlongEntry, sourceStationEquation.EquivalentStation, sourceStationEquation.Name);
            }
            objectSpace.PersistChanges(targetStationingEntity);
            return true;
        }

        private bool CreateInternalStations(Bentley.RalmeNo.Objects.IObjectTracker objectSpace)
        {
            //Fetch the Source HorizontalAlignment
            LinearEntity2dInPlan sourceHorizontalAligmanent = SourceAlignment;
            LinearEntity2dInPlan targetHorizontalAligmanent = TargetAlignment;
            
            ComplexLinElemToLinearEntity2dRule sourcegeometricRule = sourceHorizontalAligmanent.GeometricRule as ComplexLinElemToLinearEntity2dRule;
            ComplexLinElemToLinearEntity2dRule targetgeometricRule = targetHorizontalAligmanent.GeometricRule as ComplexLinElemToLinearEntity2dRule;

            // Both alignments must be built from complex linear elements, or no internal stations
            // are made.
            if (sourcegeometricRule == null || targetgeometricRule == null)
            {
                return false;
            }
            IList<FilletRule> sourceFilletRule = new List<FilletRule>();
            IList<FilletRule> targetFilletRule = new List<FilletRule>();
            
            // Fillets are collected in list order, and that order is what pairs them across the
            // two alignments.
            foreach (var element in sourcegeometricRule.LinearEntity2dInPlanList)
            {
                FilletRule linEntity2dInPlan = (element.GeometricRule as FilletRule);
                if (linEntity2dInPlan != null)
                {
                    sourceFilletRule.Add(linEntity2dInPlan);
                }
            }

            foreach (var element in targetgeometricRule.LinearEntity2dInPlanList)
            {
                FilletRule linEntity2dInPlan = (element.GeometricRule as FilletRule);
                if (linEntity2dInPlan != null)
                {
                    targetFilletRule.Add(linEntity2dInPlan);
                    double Radius = linEntity2dInPlan.TargetLinearEntity.Geometry.Length;
                }
            }
            // Fillets are paired by position, so the counts must match, or nothing is added.
            if (sourceFilletRule.Count != targetFilletRule.Count)// Source alignment and target alignment are  different
            {
                return false;
            }
            int index = 0;
            
            StationingEntity targetStationingEntity = targetHorizontalAligmanent.StationingEntity;
            // The target can still lack stationing here when the source had none and
            // CopyExistingStations returned early.
            if (targetStationingEntity == null)
            {
                //Alignment do not contain the StationingEntity hence create new StationingEntity.
                targetHorizontalAligmanent.AddStationing(m_stationMethod);
                targetStationingEntity = targetHorizontalAligmanent.StationingEntity;
            }
            int suffixIndex = 0;
            foreach (var targetFillet in targetFilletRule)
            {
                // The value called sourceRadius is the fillet's length. A target fillet of 120 and
                // a source fillet of 100 give a delta of 20.
                double sourceRadius = sourceFilletRule[index].TargetLinearEntity.Geometry.Length;

                double delta = (targetFillet.TargetLinearEntity.Geometry.Length - sourceRadius);
                DPoint3d pt = InternalStationEquationHelper.GetPI(targetFillet);
                DPoint3d endpt = targetFillet.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
                // The back distance is where the end of the target fillet projects onto the target
                // alignment.
                double backStation = targetHorizontalAligmanent.BaseGeometry.ProjectPointOnPerpendicular(endpt).DistanceAlong;
                endpt = sourceFilletRule[index].TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
                // The end of the source fillet is projected onto the source alignment. Its
                // chord-definition station becomes the ahead station.
                double projectDistance = sourceHorizontalAligmanent.BaseGeometry.ProjectPointOnPerpendicular(endpt).DistanceAlong;
                string strStation;
                // When the source has no stationing, the conversion fails and the pair is skipped.
                // suffixIndex advances only for equations that are actually added, so their
                // suffixes stay consecutive.
                if (InternalStationEquationHelper.ConvertDistanceToStationString(sourceHorizontalAligmanent, projectDistance
                     , (int)StationFormat.ChordDefinition, out strStation))
                {
                    InternalStationEquationHelper.AddInternalStation(strStation, backStation, targetStationingEntity, pt, delta, suffixIndex);
                    suffixIndex = suffixIndex + 1;
                }
                index++;
            }
            // All equations added during the loop are persisted together, once, after the loop.
            objectSpace.PersistChanges(targetStationingEntity);
            return true;
        }
         #endregion Misc
    }
}
