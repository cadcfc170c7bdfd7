/*
 * Registers ProfileGeometryAspect as a lightweight EC class that derives from the geometric
 * geometry aspect class. It adds no properties of its own and only registers object holder
 * delegates. These delegates map three relationships, for the curve, projection and intersection
 * element templates, to holder members on the aspect, and only in the forward direction.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Utilities;
using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.Common.Binders;
using Bentley.RalmeNo.Common.Utilities;
using Bentley.RalmeNo.ContentManagementModel.ECProxy;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.ECPlatform.Geometry;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
    {
    /// <summary>
    /// Only the static Class getter and the two holder delegates it registers are defined here.
    /// </summary>
    public class ECProfileGeometryAspectBinder
        {
        /// <summary>
        /// Cached class definition; it is null until Class is first read.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        public const string CLASS_ProfileGeometryAspect = "ProfileGeometryAspect";

        public static ModelLightweightClass Class
            {
            get
                {
                // The first access creates the class and registers its delegates; later calls
                // return the same instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<ProfileGeometryAspect>(CLASS_ProfileGeometryAspect, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, ProfileGeometryAspect.Create);
                    // Without this registration the relationship layer could not reach the
                    // template holders of the aspect.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    };

                return m_class;
                }
            }

        /// <summary>
        /// Returns the holder that matches the relationship name, for example
        /// ProfileProjectionElementTemplateHolder for the projection template relationship. It
        /// returns null for other names or the backward direction.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;

            string relationshipName = relation.RelationshipClass.Name;

            // Names are compared with ordinal string equality, so they must match the EC
            // relationship class name exactly.
            if (relationshipName == Constants.REL_ProfileGeometryAspect__ProfileCurveElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((ProfileGeometryAspect)instance).ProfileCurveElementTemplateHolder;
                    }
                }
            else if (relationshipName == Constants.REL_ProfileGeometryAspect__ProfileProjectionElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((ProfileGeometryAspect)instance).ProfileProjectionElementTemplateHolder;
                    }
                }
            else if (relationshipName == Constants.REL_ProfileGeometryAspect__ProfileIntersectionElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((ProfileGeometryAspect)instance).ProfileIntersectionElementTemplateHolder;
                    }
                }
            // Null tells the caller that this aspect keeps no holder for the relationship.
            return holder;
            }

        /// <summary>
        /// Writes the holder into the same member that GetObjectHolder reads for that relationship;
        /// unmatched names and backward directions are ignored.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            string relationshipName = relation.RelationshipClass.Name;

            if (relationshipName == Constants.REL_ProfileGeometryAspect__ProfileCurveElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((ProfileGeometryAspect)instance).ProfileCurveElementTemplateHolder = holder;
                    }
                }
            else if (relationshipName == Constants.REL_ProfileGeometryAspect__ProfileProjectionElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((ProfileGeometryAspect)instance).ProfileProjectionElementTemplateHolder = holder;
                    }
                }
            else if (relationshipName == Constants.REL_ProfileGeometryAspect__ProfileIntersectionElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((ProfileGeometryAspect)instance).ProfileIntersectionElementTemplateHolder = holder;
                    }
                }
            }
        }
    }
