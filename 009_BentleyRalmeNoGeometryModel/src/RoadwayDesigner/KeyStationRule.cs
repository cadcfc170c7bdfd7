/*
 * Constraint rule that keeps a key station's distance along a reference plan element as a tagged
 * entry. It also constrains a point at that distance on the reference's base geometry.
 * ReferenceDistanceAlong reads the entry back by its tag, and a separate holder points to the
 * owning KeyStation. Evaluation recomputes nothing: it only increments that key station's
 * persistence-only touch counter and reports success.
 */
using System.Collections.Generic;

using Bentley.RalmeNo.LinearGeometry.Regression;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.Geometry.ParametricCell;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class KeyStationRule : BaseConstrainedPointOwnerRule
    {
        /// <summary>
        /// Tag used to store and look up the distance entry. It is cast to uint for AddEntry and
        /// GetEntry.
        /// </summary>
        private enum ReferenceTag : int
        {
            ReferenceDistanceAlong = 1
        }

        /// <summary>
        /// Tag for the single constrained point. It is cast to int for AddConstrainedPoint, so it
        /// is kept separate from the entry tag even though both equal 1.
        /// </summary>
        private enum TargetTag : int
        {
            ConstrainedPoint = 1
        }

        /// <summary>
        /// Points to the KeyStation this rule belongs to. It is set through KeyStationHolder and
        /// read through TargetKeyStation.
        /// </summary>
        IObjectHolder m_keyStationHolder = new ObjectHolder();
        /// ------------------------------------------------------------------------
        protected KeyStationRule()
        {
        }
        /// ------------------------------------------------------------------------
        internal static KeyStationRule Create()
        {
            return new KeyStationRule();
        }
        /// ------------------------------------------------------------------------
        internal KeyStationRule(CivilModel civilModel, DistanceAlongEntry distanceAlong, LinearEntity2dInPlan reference)
            :
            base(civilModel)
        {
            AddEntry((uint)ReferenceTag.ReferenceDistanceAlong, distanceAlong);

            // The point lies at the entry's distance along the reference's base geometry with zero
            // offset.
            Bentley.GeometryNET.DPoint3d basePt = reference.BaseGeometry.GetPointAtDistanceOffset(distanceAlong.Value, 0).Coordinates;
           
            // The computed point and the entry's Parameter are passed to AddConstrainedPoint
            // together with the reference.
            AddConstrainedPoint((int)TargetTag.ConstrainedPoint, reference, basePt, distanceAlong.Parameter);

        }
        internal DistanceAlongEntry ReferenceDistanceAlong
        {
            get
            {
                // The cast throws InvalidCastException if the entry under this tag is not a
                // DistanceAlongEntry.
                return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceDistanceAlong);
            }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        internal IObjectHolder KeyStationHolder
        {
            get { return m_keyStationHolder; }
            set { m_keyStationHolder = value; }
        }
        ///--------------------------------------------------------------------------
        ///--------------------------------------------------------------------------
        private KeyStation TargetKeyStation
        {
            get { return m_keyStationHolder.ObjectReference as KeyStation; }
        }
        ///-----------------------------------------------------------------------------------
        ///   @param          objectSpace
        ///   @param          changeEvents
        ///   @param          info
        ///-----------------------------------------------------------------------------------
        protected override RuleEvaluationReport  Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // With no key station attached, nothing is recorded and success is still returned.
            if (TargetKeyStation != null)
            {
                TargetKeyStation.TouchForPersistenceOnly();
            }
            // The result is always Success, whatever the change events or cycle info.
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
        }

        /// ------------------------------------------------------------------------
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {

        }
        /// ------------------------------------------------------------------------
    }
}
