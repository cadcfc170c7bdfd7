/*
 * Abstract rule for a point entity on a profile, built on the 2d point rule.
 * TargetProfilePointEntity gives the target as a profile point, or null when the target is some
 * other kind of point. CreateGeometry evaluates the rule through ConstructTarget, wraps the result
 * using the given factory, and registers it as an owned or referenced target.
 */
using System;
namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class  BaseProfilePointEntityRule: BasePointEntity2dRule
    {
        /// <summary>
        /// dummy constructor for serialization mechanism.
        /// </summary>
        protected internal BaseProfilePointEntityRule()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Bentley.RalmeNo.GeometryModel.BaseProfilePointEntityRule"/> class.
        /// </summary>
        public BaseProfilePointEntityRule(Model.CivilModel civilModel, ProfilePointEntity targetProfilePointEntity,
                bool targetIsOwn)
            : base(civilModel, targetProfilePointEntity, targetIsOwn)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Bentley.RalmeNo.GeometryModel.BaseProfilePointEntityRule"/> class.
        /// </summary>
        public BaseProfilePointEntityRule(Model.CivilModel civilModel)
            : base(civilModel)
        {
        }

        public ProfilePointEntity TargetProfilePointEntity
        {
            get
            {
                // The as cast returns null when the 2d target is not a ProfilePointEntity.
                return TargetPointEntity2d as ProfilePointEntity;
            }
        }
        protected void CreateGeometry(IProfilePointEntityFactory factory, bool owned)
        {
            // A null factory throws before anything is evaluated.
            if (factory == null) throw new System.ArgumentNullException("null factory");
            var geometry = ConstructTarget();
            var targetProfilePointEntity = factory.CreateProfilePointEntity(geometry);
            // With owned set, the new entity is registered as owned by the rule; otherwise it is
            // only set as the referenced target.
            if (owned)
                SetOwnedTargetEntity(targetProfilePointEntity);
            else
                SetTargetPointEntity2d(targetProfilePointEntity);
        }
    }
}
