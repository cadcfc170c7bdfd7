using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Marks a station equation by a constrained point at its distance along a horizontal element.
    /// </summary>
    public class StationEquationRule : BaseConstrainedPointOwnerRule
    {

        #region Fields

        private enum TargetTag
        {
            ConstrainedPoint = 1,
        }
        private enum ReferenceTag
        {
            /// <summary>
            /// Stored under tag 0. The DistanceEntry accessor casts by this tag, so changing it
            /// breaks the lookup.
            /// </summary>
            ReferenceDistanceEntry = 0,			
        }
       
        private IObjectHolder m_stationEquationHolder = new ObjectHolder();        
        #endregion Fields

        #region Construction
        // Protected ctor for ObjectInstantiator
        /// <summary>
        /// Constructor.
        /// Protected as part of the strongly typed construction pattern.
        /// </summary>
        protected StationEquationRule()
        {
        }

        /// <summary>
        /// Should not be called by clients. Used by framework only as part of a strongly-typed
        /// instantiation pattern.
        /// </summary>
        /// <returns>The newly created object.</returns>
        /// <remarks>Clients should use the constructor for a strongly typed object instance.</remarks>
        internal static StationEquationRule Create()
        {
            return new StationEquationRule();
        }
        #endregion Construction

        #region Misc
        /// <summary>
        /// Creates a StationEquationRule object.
        /// </summary>
        /// <param name="distance">entry which specifies station value</param>
        /// <param name="reference"> Horizontal element on which station is marked.</param>        
        internal StationEquationRule(DistanceAlongEntry distance, LinearEntity2dInPlan reference)
        {
            // Setting the entries owned by this rule.
            AddEntry((uint)ReferenceTag.ReferenceDistanceEntry, distance);
            // The constrained point is created only when the reference lies in plan space.
            // Otherwise StartDistancePoint stays null.
            var geometricSpace = reference.GeometricSpace as PlanSpace;
            if (geometricSpace != null)
            {
                // The point sits on the element itself, at offset 0, at the entry's distance.
                var point = reference.BaseGeometry.GetPointAtDistanceOffset(distance.Value, 0).Coordinates;
                geometricSpace.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint, this, reference, point, false, distance.Parameter);
            }
        }

        private ConstrainedPointEntity2d StartDistancePoint
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.ConstrainedPoint);
            }
        }
        #endregion Misc

        #region Accessors

        /// <summary>
        /// Returning false reports none of this rule's entries as active.
        /// </summary>
        protected override bool IsEntryActive(Entry entry)
        {
            return false;
        }
        /// <summary>
        /// Reference distance
        /// </summary>
        public DistanceAlongEntry DistanceEntry
        {
            get
            {
                return (DistanceAlongEntry)this.GetEntry((uint)ReferenceTag.ReferenceDistanceEntry);
            }
        }
        #endregion Accessors
        #region Check Integrity

        protected override void  CheckIntegrity(ModelIntegrityReport report)
        {
            // Check DistanceEntry
            if (this.DistanceEntry == null)
            {
                // This message is logged when the distance entry is missing.
                report.AddLog(true, this, " : Missing AheadTaperEntry1.");
            }            
            // Check StationEquation
            if (this.StationEquation == null)
            {
                report.AddLog(true, this, " : Missing StationEquation.");
            }
        }
        #endregion Check Integrity

        #region Evaluation
        /// <summary>
        /// Evaluation only touches the base element of the constrained point once and persists it.
        /// It never recomputes the point.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents, Bentley.RalmeNo.Objects.DependencyCycleInfo info)
        {
            #region For touching the ConstrainedPointEntity2d
            //touch the point. This is a hack, due to Civil distributed objects bug.
            if (StartDistancePoint != null)
            {
                LinearEntity2d baseEntity = StartDistancePoint.BaseElement;
                if (baseEntity != null)
                {
                    // The touch happens only while TouchCount is 0, so repeated evaluations do not
                    // touch it again.
                    if (baseEntity.TouchCount == 0)
                    {
                        baseEntity.Touch();
                        objectSpace.PersistChanges(baseEntity);
                    }
                }
            }
            #endregion For touching the ConstrainedPointEntity2d

            return new RuleEvaluationReport();
        }


        #endregion // Evaluation

        #region Accessors
        private StationEquation StationEquation
        {
            // Null when the holder is empty or holds another type, and CheckIntegrity reports
            // that.
            get { return this.StationEquationHolder.ObjectReference as StationEquation; }
        }

        /// <summary>
        /// Pointer to the StationingEquation object
        /// </summary>
        internal IObjectHolder StationEquationHolder
        {
            get { return m_stationEquationHolder; }
            set { m_stationEquationHolder = value; }
        }        
        #endregion Accessors        
    }
}
