namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.Logging;
    using System.Collections.Generic;

    /// <summary>
    /// DTM entity volume rule that use the reference points and the Geometry
    /// </summary>
    public class DTMEntityVolumeByDTMEntitiesRule : BaseDTMEntityVolumeRule
    {
        /// <summary>
        /// Object status raised when the volume cannot be computed.
        /// </summary>
        private const uint CannotTriangulateStatus = 100;

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityVolumeByDTMEntitiesRule"/> class.
        /// </summary>
        protected DTMEntityVolumeByDTMEntitiesRule()
            : base()
        {
        }

        /// <summary>
        /// Factory for the DTMEntityRule.
        /// </summary>
        /// <returns>
        /// DTM entity volume rule.
        /// </returns>
        internal static DTMEntityVolumeByDTMEntitiesRule Create()
        {
            return new DTMEntityVolumeByDTMEntitiesRule();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityVolumeByDTMEntitiesRule"/> class.
        /// </summary>
        /// <param name="civModel">The civil model.</param>
        /// <param name="firstReferenceDTM">The first reference DTM.</param>
        /// <param name="secondReferenceDTM">The second reference DTM.</param>
        /// <param name="boundary">The boundary.</param>
        /// <param name="cutFactor">The cut factor.</param>
        /// <param name="fillFactor">The fill factor.</param>
        public DTMEntityVolumeByDTMEntitiesRule(CivilModel civModel, DTMEntity firstReferenceDTM, DTMEntity secondReferenceDTM, LinearEntity2d boundary, DoubleEntry cutFactor, DoubleEntry fillFactor)
            : base(civModel, firstReferenceDTM, boundary, cutFactor, fillFactor)
        {
            // The second surface must be registered before ConstructTarget, because
            // ToDTMReferenceEntity reads it back by this tag.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ToDTMReferenceDTM, secondReferenceDTM);
            ConstructTarget();
        }

        /// <summary>
        /// Gets the reference DTM.
        /// </summary>
        /// <value> The To DTM reference entity. </value>
        public DTMEntity ToDTMReferenceEntity
        {
            get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTag.ToDTMReferenceDTM); }
        }

        /// <summary>
        /// Construct the DTM Entity.
        /// </summary>
        protected override void ConstructTarget()
        {
            // If either surface has no DTM, the method returns early. The previous error status
            // and the previous Cut and Fill values are then left unchanged.
            if (ReferenceDTMEntity.DTM == null)
            {
                return;
            }

            if (ToDTMReferenceEntity.DTM == null)
            {
                return;
            }

            // clean previous status if any
            RemoveObjectStatus(CannotTriangulateStatus);

            Bentley.TerrainModelNET.VolumeCriteria criteria = new Bentley.TerrainModelNET.VolumeCriteria();

            // With no boundary, the volume criteria keep their default polygon. The boundary curve
            // is stroked into chords so the polygon is made of straight segments.
            if (ReferenceLinearEntity != null)
            {
                criteria.VolumePolygon = ReferenceLinearEntity.BaseGeometry.StrokeByChord(Helpers.DefaultCurveStroking).GetVertices();
            }

            try
            {
                Bentley.TerrainModelNET.DTM from = ReferenceDTMEntity.DTM;
                Bentley.TerrainModelNET.DTM to = ToDTMReferenceEntity.DTM;

                // Both surfaces pass CheckTriangulationParams before the volume call.
                CheckTriangulationParams(from);
                CheckTriangulationParams(to);

                // The volume is measured between the first surface and the second surface.
                Bentley.TerrainModelNET.VolumeResult result = from.CalculatePrismoidalVolumeToSurface(to, criteria);

                // Raw volumes are scaled by their factors. For example, a fill of 200 with a
                // factor of 1.1 gives Fill = 220, and a cut of 50 with a factor of 0.9 gives Cut =
                // 45.
                Fill = result.FillVolume * FillFactor.Value;
                Cut = result.CutVolume * CutFactor.Value;
            }
            catch (Bentley.TerrainModelNET.DTMException)
            {
                AddObjectStatus("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Error, CannotTriangulateStatus, "DTMEntityVolumeByDTMEntitiesRule", StringLocalizer.Instance.GetLocalizedString("VolumeError"), StringLocalizer.Instance.GetLocalizedString("VolumeErrorDescr"));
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
            // The volume is recomputed on every change. The report is always Successful, even when
            // the computation only recorded an error status.
            ConstructTarget();
            return new RuleEvaluationReport(RuleProcessingStatus.Successful);
        }

        /// <summary>
        /// Check the integrity.
        /// </summary>
        /// <param name="report">Log.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // log if the property/entities is/are missing
            if (ToDTMReferenceEntity == null)
            {
                // The log line is added through report, so report is dereferenced here.
                report.AddLog(true, this, " : Missing ToDTMReferenceEntity.");
            }

            if (report == null)
            {
                throw new System.Exception("The method or operation is not implemented.");
            }
        }

        /// <summary>
        /// Reference tags.
        /// </summary>
        private enum ReferenceTag : int
        {
            /// <summary>
            /// Reference DTM.
            /// </summary>
            ToDTMReferenceDTM = 3,
        }
    }
}
