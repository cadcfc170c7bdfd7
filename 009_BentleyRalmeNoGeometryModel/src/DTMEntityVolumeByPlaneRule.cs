namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.Logging;
    using System.Collections.Generic;

    /// <summary>
    /// DTM entity volume rule that use the plane
    /// </summary>
    public class DTMEntityVolumeByPlaneRule : BaseDTMEntityVolumeRule
    {
        /// <summary>
        /// Object status raised when the volume cannot be computed.
        /// </summary>
        private const uint CannotTriangulateStatus = 100;

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityVolumeByPlaneRule"/> class.
        /// </summary>
        protected DTMEntityVolumeByPlaneRule()
            : base()
        {
        }

        /// <summary>
        /// Factory for the DTMEntityRule.
        /// </summary>
        /// <returns>
        /// DTM entity volume rule.
        /// </returns>
        internal static DTMEntityVolumeByPlaneRule Create()
        {
            return new DTMEntityVolumeByPlaneRule();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityVolumeByPlaneRule"/> class.
        /// </summary>
        /// <param name="civModel">The civil model.</param>
        /// <param name="referenceDTM">The reference DTM.</param>
        /// <param name="boundary">The boundary.</param>
        /// <param name="plane">The plane.</param>
        /// <param name="cutFactor">The cut factor entry.</param>
        /// <param name="fillFactor">The fill factor entry.</param>
        public DTMEntityVolumeByPlaneRule(CivilModel civModel, DTMEntity referenceDTM, LinearEntity2d boundary, SignedDistanceEntry plane, DoubleEntry cutFactor, DoubleEntry fillFactor)
            : base(civModel, referenceDTM, boundary, cutFactor, fillFactor)
        {
            // The plane must be added before ConstructTarget, because the Plane getter reads it by
            // this tag.
            AddEntry((uint)EntryTag.Plane, plane);
            ConstructTarget();
        }

        /// <summary>
        /// Gets the cut and fill plane.
        /// </summary>
        /// <value> The plane. </value>
        public SignedDistanceEntry Plane
        {
            get
            {
                // The stored entry may be a plain DistanceEntry. In that case it is wrapped in a
                // new SignedDistanceEntry with the same value.
                Entry entry = GetEntry((uint)EntryTag.Plane);
                if (entry is DistanceEntry)
                {
                    // Each read of a DistanceEntry returns a fresh object, so changes made to the
                    // returned entry are not stored in the rule.
                    return new SignedDistanceEntry((entry as DistanceEntry).Value);
                }

                // Any other entry type makes this cast throw InvalidCastException. A missing entry
                // returns null.
                return (SignedDistanceEntry)entry;
            }
        }

        /// <summary>
        /// Check the integrity.
        /// </summary>
        /// <param name="report">Log.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (Plane == null)
            {
                report.AddLog(true, this, " : Missing Plane.");
            }
        }

        /// <summary>
        /// Construct the target.
        /// </summary>
        protected override void ConstructTarget()
        {
            // Without a DTM, the method returns before clearing the status, and Cut and Fill keep
            // their last values.
            if (ReferenceDTMEntity.DTM == null)
            {
                return;
            }

            // clean previous status if any
            RemoveObjectStatus(CannotTriangulateStatus);

            Bentley.TerrainModelNET.VolumeCriteria criteria = new Bentley.TerrainModelNET.VolumeCriteria();

            if (ReferenceLinearEntity != null)
            {
                // The boundary is stroked into straight chords to form the volume polygon. With no
                // boundary, the default criteria are used.
                criteria.VolumePolygon = ReferenceLinearEntity.BaseGeometry.StrokeByChord(Helpers.DefaultCurveStroking).GetVertices();
            }

            try
            {
                Bentley.TerrainModelNET.DTM from = ReferenceDTMEntity.DTM;

                CheckTriangulationParams(from);

                // Cut and fill are measured against the horizontal level at Plane.Value. Surface
                // parts above that level and parts below it go into the two results separately.
                Bentley.TerrainModelNET.VolumeResult result = from.CalculatePrismoidalVolumeToElevation(Plane.Value, criteria);

                // The factors scale the raw volumes. For example, a fill of 80 with a factor of
                // 1.25 gives Fill = 100.
                Fill = result.FillVolume * FillFactor.Value;
                Cut = result.CutVolume * CutFactor.Value;
            }
            catch
            {
                AddObjectStatus("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Error, CannotTriangulateStatus, "DTMEntityVolumeByPlaneRule", StringLocalizer.Instance.GetLocalizedString("VolumeError"), StringLocalizer.Instance.GetLocalizedString("VolumeErrorDescr"));
                Fill = 0;
                Cut = 0;
            }
        }

        /// <summary>
        /// Update rule if input is changed.
        /// </summary>
        /// <param name="objectSpace">Relationship space to Evaluate Model.</param>
        /// <param name="changeEvents">Biw IEnumerable ChangeEvents.</param>
        /// <param name="info">DependencyCycle information.</param>
        /// <returns> The opcode indicating what must be done to this object. </returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // The rule recomputes on every change and always reports Successful, even when an
            // error status was recorded.
            ConstructTarget();
            return new RuleEvaluationReport(RuleProcessingStatus.Successful);
        }

        /// <summary>
        /// Defining the enum for the Entry integers use in the dgn.
        /// </summary>
        private enum EntryTag : int
        {
            /// <summary>
            /// The cut and fill plane.
            /// </summary>
            Plane = 3,
        }
    }
}
