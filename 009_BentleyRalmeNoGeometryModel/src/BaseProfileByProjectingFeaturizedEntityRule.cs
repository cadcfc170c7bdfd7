using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// A base class representing a rule that updates a profile entity based on projecting a featurized entity onto the profile.
    /// </summary>
    public abstract class BaseProfileByProjectingFeaturizedEntityRule : BaseProfileEntityRule
        {
        #region Public properties

        /// <summary>
        /// The featurized entity that the profile entity was projected from.
        /// </summary>
        public abstract Model.FeaturizedEntity ToProjectFeaturizedEntity { get; }

        #endregion Public properties

        #region Constructors

        /// <summary>
        /// Initializes the base class. Intended for internal use only.
        /// </summary>
        protected internal BaseProfileByProjectingFeaturizedEntityRule()
            {
            }

        /// <summary>
        /// Initializes the base class with the Civil Model and the target profile entity.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="targetProfileEntity"></param>
        public BaseProfileByProjectingFeaturizedEntityRule(Model.CivilModel civilModel, ProfileEntity targetProfileEntity)
            : base(civilModel, targetProfileEntity)
            {
            }

        /// <summary>
        /// Initializes the base class with the Civil Model and the target profile entity.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="targetProfileEntity"></param>
        /// <param name="targetIsOwned"></param>
        public BaseProfileByProjectingFeaturizedEntityRule(Model.CivilModel civilModel, ProfileEntity targetProfileEntity, bool targetIsOwned)
            : base(civilModel, targetProfileEntity, targetIsOwned)
            {
            }

        /// <summary>
        /// Initializes the base class with the Civil Model.
        /// </summary>
        /// <param name="civilModel"></param>
        public BaseProfileByProjectingFeaturizedEntityRule(Model.CivilModel civilModel)
            : base(civilModel)
            {
            }
        #endregion Constructors

        /// <summary>
        /// Gets a value indicating if the target represents the projected element.
        /// </summary>
        /// <remarks>
        /// The base implementation returns true.
        /// </remarks>
        protected virtual bool TargetIsRepresentationOfProjectedElement
            {
            get
                {
                // Derived rules override this to return false when their target should not be
                // marked as representing the projected entity.
                return true;
                }
            }

        /// <summary>
        /// Sets the target(s) on the rule.
        /// </summary>
        /// <param name="target">The target entity that is updated by the entity rule.</param>
        /// <param name="owned">When set to true, indicates that the entity rule owns the target element. Intended for use by internal classes only.</param>
        public override void SetTargetEntity(LinearEntity2d target, bool owned)
            {
            // The marking below reads TargetProfileEntity rather than the target argument, so it
            // relies on this base call running first.
            base.SetTargetEntity(target, owned);

            // The target is marked only when both checks pass. Otherwise it is left as it is, and
            // nothing here clears a representation set by an earlier call.
            if (TargetIsRepresentationOfProjectedElement && ToProjectFeaturizedEntity != null)
                {
                // The abstract getter is read again here, so it must return the same entity it
                // returned for the null check above.
                TargetProfileEntity.SetRepresentionOf(ToProjectFeaturizedEntity);
                }
            }
        }
    }
