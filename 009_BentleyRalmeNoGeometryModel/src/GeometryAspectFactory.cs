/*
 * Wraps the plan space's own linear-entity factory so that every entity it creates is passed
 * through one post-processing delegate before being handed back. The three constructors differ
 * only in how that delegate attaches aspects: from a list of geometry aspects, from a single
 * aspect, or from object settings. The entity returned is the same instance the inner factory
 * produced.
 */
using System.Collections.Generic;

using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Implementation using <see cref= "PlanSpace" /> that applies symbologies to created entity.
    /// </summary>
    public sealed class GeometryAspectFactory : ILinearEntity2dFactory
    {
        // factory function
        private readonly System.Func<LinearEntity2d, LinearEntity2d> m_geometryAspectFactory;
        // actual factory object
        private readonly ILinearEntity2dFactory m_factory;

        /// <summary>
        /// Constructor for list of GeometryAspect.
        /// </summary>
        public GeometryAspectFactory(PlanSpace planSpace, IEnumerable<GeometryAspect> geometryAspects)
        {
            m_factory = planSpace.GetLinearEntity2dInPlanFactory();

            // The aspect sequence is captured, not copied, so it is enumerated again on every
            // creation call. Each aspect whose domain class matches the entity's runtime type is
            // applied in enumeration order, so several matches mean several calls to
            // SetGeometryAspect.
            m_geometryAspectFactory = delegate(LinearEntity2d entity)
                {
                    foreach (GeometryAspect asp in geometryAspects)
                    {
                        if (asp.DoesTypeMatchDomainClass(entity.GetType()))
                        {
                            entity.SetGeometryAspect(asp);
                        }
                    }

                    return entity;
                };
        }

        /// <summary>
        /// Constructor for a single instance of GeometryAspect.
        /// </summary>
        /// <param name="planSpace"></param>
        /// <param name="geometryAspect"></param>
        public GeometryAspectFactory(PlanSpace planSpace, GeometryAspect geometryAspect)
        {
            m_factory = planSpace.GetLinearEntity2dInPlanFactory();

            m_geometryAspectFactory = delegate (LinearEntity2d entity)
            {
                // If the type does not match, the entity is returned without an aspect.
                if (geometryAspect.DoesTypeMatchDomainClass(entity.GetType()))
                {
                    entity.SetGeometryAspect(geometryAspect);
                }

                return entity;
            };
        }

        /// <summary>
        /// Constructor for ObjectSettings.
        /// </summary>
        /// <param name="planSpace"></param>
        /// <param name="objectSettings"></param>
        public GeometryAspectFactory(PlanSpace planSpace, ObjectSettings objectSettings)
        {
            m_factory = planSpace.GetLinearEntity2dInPlanFactory();

            m_geometryAspectFactory = delegate (LinearEntity2d entity)
            {
                // No type filter is applied here; each application settings object decides for
                // itself what to set on the entity.
                foreach (ApplicationObjectSettings app in objectSettings.ApplicationObjectSettings)
                {
                    app.SetAspectForEntity(entity);
                }

                return entity;
            };
        }

        /// <summary>
        /// This is an explicit interface implementation, so it can only be called through an
        /// ILinearEntity2dFactory reference. Creation always comes first and aspect assignment
        /// second.
        /// </summary>
        LinearEntity2d  ILinearEntity2dFactory.CreateLinearEntity2d(LinearElement linearElement)
        {
            var lelem = m_factory.CreateLinearEntity2d(linearElement);

            return m_geometryAspectFactory(lelem);
        }
    }
}
