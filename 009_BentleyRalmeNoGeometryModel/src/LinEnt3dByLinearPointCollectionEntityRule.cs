/*
 * Builds a 3D line string from the vertices of a referenced linear point collection entity. The
 * constructor registers that entity as the rule's only mandatory reference and then creates the
 * geometry. ConstructTarget returns null whenever the reference reads as null, and CheckIntegrity
 * logs it as missing.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class LinEnt3dByLinearPointCollectionEntityRule : BaseLinEnt3dRule
        {
        protected LinEnt3dByLinearPointCollectionEntityRule ()
            {
            }

        /// <summary>
        /// Returns a rule with no reference registered and no geometry created.
        /// </summary>
        internal static LinEnt3dByLinearPointCollectionEntityRule Create()
            {
            return new LinEnt3dByLinearPointCollectionEntityRule();
            }

        public LinEnt3dByLinearPointCollectionEntityRule(CivilModel civilModel, LinearPointCollectionEntity refPointCollectionEntity, ILinearEntity3dFactory factory) : base(civilModel)
            {
            // The reference is registered before CreateGeometry is called with the factory.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencePointCollection, refPointCollectionEntity);
            CreateGeometry(factory, true);
            }

        public LinearPointCollectionEntity ReferencePointCollection
            {
            get { return GetReferenceEntity<LinearPointCollectionEntity> ((uint) ReferenceTag.ReferencePointCollection); }
            }

        /// <summary>
        /// Method called to construct the geometry of the LinearEntity3d.
        /// </summary>
        protected override LinearElement ConstructTarget()
            {
            LinearPointCollectionEntity collEntity = ReferencePointCollection;

            if (null == collEntity)
                {
                return null;
                }
            // Vertices are taken in the collection's order, so the line string follows the points
            // as they are stored.
            LineString3d ls = LineString3d.Create1(collEntity.PointCollection.GetVertices());

            return ls;
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            base.CheckIntegrity(report);

            if (null  == ReferencePointCollection)
                {
                report.AddLog(true, this, " : Missing ReferencePointCollection.");
                }
            }

        // Reference entries for this rule
        private enum ReferenceTag : uint
            {
            /// <summary>
            /// The constructor, the property and the integrity check all key the reference by this
            /// value, 2.
            /// </summary>
            ReferencePointCollection = 2,
            }

    }
}
