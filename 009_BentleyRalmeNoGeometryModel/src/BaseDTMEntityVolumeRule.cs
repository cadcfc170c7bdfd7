using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base class for volume rules.
    /// It accepts a TIN model that will serve as a base surface;
    /// boundary element that is used to determine the volume between surfaces;
    /// factors for cut and fill operations.
    /// </summary>
    public abstract class BaseDTMEntityVolumeRule : BaseGeometricRule
    {
        /// <summary>
        /// The error tags of this rule.
        /// </summary>
        protected enum ErrorTag
        {
            /// <summary>
            /// Error tag values are distinct from the entry and reference tag values used by this
            /// rule.
            /// </summary>
            DTMVolumeError = 100
        }

        /// <summary>
        /// The Entry type tags for tag to double map for the entry holding factor values.
        /// </summary>
        private enum EntryTag
        {
            /// <summary>
            /// The entry tags start at 1, while the reference tags start at 0. These are separate
            /// tag maps, and the numbers are stored keys, so they must not be renumbered.
            /// </summary>
            CutFactor = 1,
            FillFactor,
        }

        /// <summary>
        /// The Reference type tags for tag to Entity map for the entity holding reference to a second entity.
        /// </summary>
        private enum ReferenceTag
        {
            /// <summary>
            /// The reference DTM is added as mandatory, and the boundary only when one is given, so
            /// ReferenceLinearEntity may be null.
            /// </summary>
            ReferenceDTM = 0,
            ReferencedBoundaryElement
        }

        /// <summary>
        /// Computed cut and fill totals. They are held only in fields and are not stored as rule
        /// entries.
        /// </summary>
        private double m_cut = 0;
        private double m_fill = 0;

        protected abstract void ConstructTarget();

        /// <summary>
        /// Default constructor
        /// </summary>
        internal BaseDTMEntityVolumeRule()
        {
        }

        /// <summary>
        /// A constructor for BaseDTMEntityVolumeRule object.
        /// </summary>
        /// <param name="civModel">Civil model that will own the rule.</param>
        /// <param name="referenceDTM">Terrain model that will serve as a base model.</param>
        /// <param name="boundary">Element boundary.</param>
        /// <param name="cutFactor">Factor applied to cut values.</param>
        /// <param name="fillFactor">Factor applied to fill values.</param>
        public BaseDTMEntityVolumeRule(CivilModel civModel, DTMEntity referenceDTM, LinearEntity2d boundary, DoubleEntry cutFactor, DoubleEntry fillFactor)
            : base(civModel)
        {
            // Add the reference model as Entity type that would be used when adding record from or to ecdatabase.

            base.AddMandatoryReferenceEntity((uint)BaseDTMEntityVolumeRule.ReferenceTag.ReferenceDTM, referenceDTM);
            if (boundary != null)
                base.AddNotMandatoryReferenceEntity((uint)BaseDTMEntityVolumeRule.ReferenceTag.ReferencedBoundaryElement, boundary, false);

            base.AddEntry((uint)BaseDTMEntityVolumeRule.EntryTag.CutFactor, cutFactor);
            base.AddEntry((uint)BaseDTMEntityVolumeRule.EntryTag.FillFactor, fillFactor);
        }

        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // Evaluation only rebuilds the target. Subclasses compute the volumes in
            // ConstructTarget.
            ConstructTarget();

        }

        /// <summary>
        /// Triangulation with a zero maximum or minimum edge is replaced by 0.0001 for that
        /// setting. The surface is retriangulated only when something changed, so valid settings
        /// cost nothing.
        /// </summary>
        protected void CheckTriangulationParams(DTM dtm)
        {
            double maxEdge, minEdge;
            DTMEdgeOption length;
            double minFlipRatio;
            // The edge option and flip ratio are read only so they can be passed back unchanged.
            dtm.GetTriangulationParameters(out maxEdge, out minEdge, out length, out minFlipRatio);
            bool needTriangulate = false;
            if (maxEdge == 0)
            {
                maxEdge = 0.0001;
                needTriangulate = true;
            }
            if (minEdge == 0)
            {
                minEdge = 0.0001;
                needTriangulate = true;
            }
            if (needTriangulate)
            {
                dtm.SetTriangulationParameters(maxEdge, minEdge, length, minFlipRatio);
                dtm.Triangulate();
            }
        }

        /// <summary>
        /// Access to the earlier attached terrain model.
        /// </summary>
        public DTMEntity ReferenceDTMEntity
        {
            get { return base.GetReferenceEntity<DTMEntity>((uint)(BaseDTMEntityVolumeRule.ReferenceTag.ReferenceDTM)); }
        }

        /// <summary>
        /// Access to the boundary linear element attached earlier.
        /// </summary>
        public LinearEntity2d ReferenceLinearEntity
        {
            get { return base.GetReferenceEntity<LinearEntity2d>((uint)(BaseDTMEntityVolumeRule.ReferenceTag.ReferencedBoundaryElement)); }
        }

        /// <summary>
        /// Access to the cut factor double wrapper associated with this rule.
        /// </summary>
        public DoubleEntry CutFactor
        {
            get { return (DoubleEntry)base.GetEntry((uint)BaseDTMEntityVolumeRule.EntryTag.CutFactor); }
        }

        /// <summary>
        /// Access to the fill factor double wrapper associated with this rule.
        /// </summary>
        public DoubleEntry FillFactor
        {
            get { return (DoubleEntry)base.GetEntry((uint)BaseDTMEntityVolumeRule.EntryTag.FillFactor); }
        }

        public double Cut
        {
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
            get { return m_cut; }
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
            set { m_cut = value; }
        }

        public double Fill
        {
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
            get { return m_fill; }
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
            set { m_fill = value; }
        }

        /// <summary>
        /// Check if the rule is completed and write out the report.
        /// </summary>
        /// <param name="report"> The report to be generated.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (this.ReferenceDTMEntity == null)
            {
                string error = " : Missing ReferenceDTMEntity.";
                report.AddLog(true, this, error);
            }
            // Cut is checked for NaN only when a cut factor exists, so a missing factor logs one
            // error, not two.
            if (this.CutFactor == null)
            {
                string error = " : Missing CutFactor.";
                report.AddLog(true, this, error);
            }
            else if (double.IsNaN(this.Cut))
            {
                string error = " : Missing Cut.";
                report.AddLog(true, this, error);
            }

            // Fill follows the same rule as cut: a NaN fill is reported only when the fill factor
            // is present.
            if (this.FillFactor == null)
            {
                string error = " : Missing FillFactor.";
                report.AddLog(true, this, error);
            }
            else if (double.IsNaN(this.Fill))
            {
                string error = " : Missing Fill.";
                report.AddLog(true, this, error);
            }
        }

        public override GeometricEntity TargetGeometricEntity
        {
            // This rule produces no geometric entity, so it returns null here and 0 as the target
            // tag.
            get { return null; }
        }

        protected override uint TargetEntityTag
        {
            get
            {
                return 0;    //Cut and Fill are not stored in the GeometricEntity. Just return 0.
            }
        }

    }
}
