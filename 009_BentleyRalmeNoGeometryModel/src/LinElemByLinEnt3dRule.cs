using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LinElemByLinEnt3dRule : BaseLinElemHorizontalRule
    {
        public enum ReferenceTags
        {
            Reference3d = 1,
        }
        protected LinElemByLinEnt3dRule()
        {
        }

        internal static LinElemByLinEnt3dRule Create()
        {
            return new LinElemByLinEnt3dRule();
        }

        /// <summary>
        /// The 3d reference is mandatory and must be registered before CreateGeometry, since
        /// building the target reads it back through LinearElementReference. The target is owned.
        /// </summary>
        public LinElemByLinEnt3dRule(CivilModel civilModel, LinearEntity3d reference, ILinearEntity2dFactory factory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTags.Reference3d, reference);
            CreateGeometry(factory, true);
        }

        /// <summary> Constructor of sharped features.  </summary>
        /// <param name="civilModel"> Civil model where to create this alignment feature. </param>
        /// <param name="reference"> Reference of sharped feature. </param>
        /// <param name="factory"> Geometry factory. </param>
        /// <param name="targetIsOwned"> Determines if data is owned by this element. </param>
        public LinElemByLinEnt3dRule(CivilModel civilModel, LinearEntity3d reference, ILinearEntity2dFactory factory, bool targetIsOwned)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTags.Reference3d, reference);
            CreateGeometry(factory, targetIsOwned);
        }

        public LinearEntity3d LinearElementReference
        {
            get
            {
                return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTags.Reference3d);
            }
        }

        /// <summary> We do not want this rule (as well as the default construction rule)
        /// to be streamed for we do not want users to be
        /// able to modify/break the 2d/3d model relationship.
        /// Object is however streamed automatically because we rely on <see cref="EvaluationMode"/> set to <see cref="EvaluationMode.Construction"/>. </summary>
        public override EvaluationMode EvaluationMode
        {
            get
            {
                return EvaluationMode.Construction;
            }
        }

        protected override Bentley.RalmeNo.LinearGeometry.LinearElement ConstructTarget()
        {
            LinearEntity3d refELem = LinearElementReference;
            // With no 3d reference, no target is built; CheckIntegrity reports the same case as an
            // error.
            if (refELem == null)
            {
                return null;
            }

            return Helpers.Construct2dFrom3d(refELem);
        }

        /// <summary> Entity has been set (not constructed). </summary>
        /// <param name="target"> The target. </param>
        /// <param name="owned"> Determines is the data is owned by this entity. </param>
        public override void SetTargetEntity(LinearEntity2d target, bool owned)
        {
            // The target is marked as representing the 3d reference before the base stores it, so
            // the link already exists once the target is set.
            target.SetRepresentionOf(LinearElementReference);
            base.SetTargetEntity(target, owned);
        }

        /// <summary> Check that this entity is valid and that the construction rule if present is valid. </summary>
        /// <param name="report"> The report. </param>
        protected override void CheckIntegrity(Objects.ModelIntegrityReport report)
        {
            if (LinearElementReference == null)
            {
                // The first argument marks this log entry as an error.
                report.AddLog(true, this, "Missing 3d Reference");
            }
        }
    }
}
