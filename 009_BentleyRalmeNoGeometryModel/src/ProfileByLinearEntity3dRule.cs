using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <public/>
    /// <internal/>
    public class ProfileByLinearEntity3dRule : BaseProfileEntityRule
    {
        /// <summary>
        /// The tag values index the reference slots, so they must stay stable once stored; the 2d
        /// tag is 2 and the 3d tag is 3.
        /// </summary>
        private enum ReferenceTag : uint
        {
            ReferenceLinearEntity2d = 2, 
            ReferenceLinearEntity3d,
        }

        protected ProfileByLinearEntity3dRule() : base()
        {
        }

        //_USTN_DOC: [InternalDevDoc,InternalPublic]
        internal static ProfileByLinearEntity3dRule Create()
        {
            return new ProfileByLinearEntity3dRule();
        }
        /// <summary>
        /// Constructor.  Establishes a ProfileByLinearEntity3dRule using a reference three-dimensional linear element.
        ///  The foot profile will be geometrically coincident uses the provided three-dimensional linear element.
        /// </summary>
        /// <param name="civilModel">The civil model in which the profile will reside</param>
        /// <param name="referenceLinearEntity3d">The 3d linear entity to use as source of the profile</param>
        /// <param name="referenceLinearEntity2d">The 2d linear entity used to defined planmetric portion of the profile by association</param>
        /// <param name="factory">The factory to use to create the actual target geometry</param>
        public ProfileByLinearEntity3dRule(CivilModel civilModel, LinearEntity3d referenceLinearEntity3d, LinearEntity2dInPlan referenceLinearEntity2d, BaseProfileEntityFactory factory) : base(civilModel)
        {
            // Both references are mandatory and must be registered before CreateGeometry, which
            // builds the target from them.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2d);
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// The reference 3d linear entity around which the profile is based.
        /// </summary>
        public LinearEntity3d ReferenceLinearEntity3d
        {
            get
            {
                return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferenceLinearEntity3d);
            }
        }

        /// <summary>
        /// The 2d linear entity that acts as a map to associate the source 3d geometry.
        /// </summary>
        public LinearEntity2dInPlan ReferenceLinearEntity2d
        {
            get
            {
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
            }
        }

        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Only the in-plan reference asks for its active 3d geometry; any other entity falls
            // back to the base rule's interest.
            if (entity == ReferenceLinearEntity2d)
                return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;

            return base.GetLinear2dReferenceInterest(entity);
        }

        /// <summary>
        /// Constructs a three-dimensional profile from an active three-dimensional linear entity and 
        /// a two-dimensional in plan linear entity using the profile of the in-plan to constrain the profile of the three -imensional element.
        /// </summary>
        /// <returns>Returns the constructed three-dimensional profile line, or null if the dependent geometry in the profile interval is invalid.</returns>
        //_USTN_DOC: [InternalPublic]
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // Either missing reference, or a reference with no base geometry, yields no profile
            // rather than an error.
            if (ReferenceLinearEntity3d == null || ReferenceLinearEntity3d.BaseGeometry == null)
                return null;

            // Doesn't make a whole lot of sense to me but trying to keep it consistent with the previous profile
            if (ReferenceLinearEntity2d == null || ReferenceLinearEntity2d.BaseGeometry == null)
                return null;

            // The 3d element's profile is mapped onto the stations of the in-plan element.
            return Helpers.ConstructProfileFrom3d(ReferenceLinearEntity3d, ReferenceLinearEntity2d);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Each missing reference is logged on its own, so a rule missing both gets two
            // entries.
            if (ReferenceLinearEntity3d == null)
                report.AddLog(true, this, " : Missing ReferenceLinearEntity3d.");

            if (ReferenceLinearEntity2d == null)
                report.AddLog(true, this, " : Missing ReferenceLinearEntity2d.");
        }
    }
}
