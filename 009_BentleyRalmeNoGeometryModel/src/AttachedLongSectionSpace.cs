using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents an attached plan space, which is generated when long sections are attached
    /// to an alignment. The attached plan space can be queried for information such as the bundled linear entities.
    /// </summary>
    /// <seealso cref="T:Bentley.RalmeNo.GeometryModel.LongSectionSpace" />
    public class AttachedLongSectionSpace : LongSectionSpace
    {
        #region private fields

        /// <summary>
        /// Holds the long section space this attached space mirrors. In this class it is set only
        /// by the private constructor.
        /// </summary>
        private IObjectHolder m_longSectionHolder = new ObjectHolder();

        #endregion
        #region Constructors
        /// <summary>
        /// Constructs an empty <see cref="AttachedLongSectionSpace" />
        /// </summary>
        protected AttachedLongSectionSpace()
        {
        }

        internal static AttachedLongSectionSpace Create()
        {
            return new AttachedLongSectionSpace();
        }

        /// <summary>
        /// The linear definition given here is the shadow copy of the alignment, not the alignment
        /// itself.
        /// </summary>
        private AttachedLongSectionSpace(LinearEntity2dInPlan linearDefinition,
            LongSectionSpace attachedSectionSpace)
            : base(linearDefinition, true)
        {
            m_longSectionHolder.ObjectReference = attachedSectionSpace;
        }

        /// <summary>
        /// Persists through the tracker before returning, so callers always receive an already
        /// tracked space.
        /// </summary>
        private static AttachedLongSectionSpace CreateInstance(IObjectTracker objectTracker,
            LinearEntity2dInPlan linearDefinition,
            LongSectionSpace sectionSpace)
        {
            AttachedLongSectionSpace attachedLongSectionSpace =
                new AttachedLongSectionSpace(linearDefinition, sectionSpace);
            objectTracker.PersistChanges(attachedLongSectionSpace);
            return attachedLongSectionSpace;
        }

        #endregion

        /// <summary>
        /// Gets whether this has a DTM
        /// </summary>
        protected override bool WantsDTMProfile => false;

        /// <summary>
        /// Gets or sets a value indicating whether [long section holder].
        /// </summary>
        /// <value>The long section holder.</value>
        internal IObjectHolder LongSectionHolder
        {
            get
            {
                return m_longSectionHolder;
            }
            set
            {
                m_longSectionHolder = value;
            }
        }

        /// <summary>
        /// Returns null when the entity is not a LinearEntity2dInPlan, or when the created shadow
        /// is not a LinearEntity2dInPlanShadow.
        /// </summary>
        private static LinearEntity2dInPlanShadow CreateShadowElement(GeometricEntity entity)
        {
            LinearEntity2dInPlan shadow = null;
            LinearEntity2dInPlan linear = entity as LinearEntity2dInPlan;
            if (linear != null)
            {
                // Scratch list required by CreateShadow; its contents are discarded.
                List<GeometricEntity> theirShadows = new List<GeometricEntity>();
                shadow = linear.CreateShadow(theirShadows);
            }
            return shadow as LinearEntity2dInPlanShadow;
        }

        /// <summary>
        /// Gets an existing attached long section space.
        /// </summary>
        /// <param name="planElement">The plan element.</param>
        /// <returns></returns>
        public static AttachedLongSectionSpace GetAttachedLongSectionSpace(LinearEntity2dInPlan planElement)
        {
            // The first attached space whose civil model is active wins. Spaces in inactive or
            // missing models are ignored, and null is returned when none match.
            foreach (Entity dep in planElement.GetDependentsEntities())
            {
                AttachedLongSectionSpace attachedLS = dep as AttachedLongSectionSpace;
                // A missing GeometricModel or CivilModel makes the chain null, which does not
                // equal true.
                if (attachedLS != null && attachedLS.GeometricModel?.CivilModel?.IsActive == true)
                    return attachedLS;
            }
            return null;
        }

        /// <summary>
        /// Gets or creates the long section space attached to this plan element.
        /// </summary>
        /// <param name="objectSpace"> The <see cref="IObjectSpace" /> in which to create (if necessary) the <see cref="AttachedLongSectionSpace" />. </param>
        /// <param name="planElement">The plan element.</param>
        /// <returns></returns>
        public static AttachedLongSectionSpace GetOrCreateAttachedLongSectionSpace(IObjectSpace objectSpace,
            LinearEntity2dInPlan planElement)
        {
            AttachedLongSectionSpace attachedLongSectionSpace = GetAttachedLongSectionSpace(planElement);

            if (attachedLongSectionSpace == null)
            {
                // Creation order: shadow, geometric model, civil model, name registration,
                // persist, then the space over the shadow.
                LinearEntity2dInPlan shadowElement = CreateShadowElement(planElement);

                PlanSpace planSpace = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace).PlanSpace;

                // Called only so that the civil model exists; the return value is not used.
                Model.CivilModel.GetCivilModelAndCreateIfDontExist(objectSpace);
                // A null name makes AddEntity generate a "Plan-" name. TFeatureFactory hands back
                // the shadow itself for every feature.
                shadowElement =
                    planSpace.CreateFeaturizedLinearEntity2dFromLinearEntity2d(null, shadowElement,
                        new TFeatureFactory(shadowElement)) as LinearEntity2dInPlan;
                // The shadow is persisted before the space that references it is created.
                objectSpace.PersistChanges(shadowElement);

                attachedLongSectionSpace = CreateInstance(objectSpace, shadowElement,
                    planElement.LongSectionSpace);
            }

            return attachedLongSectionSpace;
        }

        /// <summary> A factory that generates the same instance for all the features.
        /// This is uses when a plan element has a single shadow copy.
        /// </summary>
        private class TFeatureFactory : IFeatureFactory
        {
            private FeaturizedEntity m_entity;
            /// <summary>
            /// Initializes a new instance of the <see cref="TFeatureFactory"/> class.
            /// </summary>
            /// <param name="entity">The entity.</param>
            public TFeatureFactory(FeaturizedEntity entity)
            {
                m_entity = entity;
            }

            /// <summary>
            /// Creates the feature.
            /// </summary>
            /// <param name="entity">The entity.</param>
            /// <returns></returns>
            public FeaturizedEntity CreateFeature(FeaturizedEntity entity)
            {
                return m_entity;
            }
        }
    }
}
