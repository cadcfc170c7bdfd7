/*
 * Binds two more model types to lightweight EC classes, each through a static Class accessor that
 * builds its ModelLightweightClass on first read and caches it. Role gets a Description string
 * property and a backward link to its owning Category. RoleSetOverrides, built over the
 * RoleSetBase class, gets two single-object links: backward to the AnnotationGroupReference that
 * owns it and forward to a RoleSet. The handlers match the relationship class name and direction,
 * then read or write one holder member; anything else returns null or does nothing.
 */
using System.Linq;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using ECInstances = Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    public class ECRoleBinder //DO NOT derive from IECCLassRegistrar since binding is custom built -- inherits ECClassBinder
    {
        #region private data members
        /// <summary>
        /// Null until Class is first read; after that, the one cached class.
        /// </summary>
        private static ModelLightweightClass s_class = null;
        #endregion

        #region private constants
        private const string CLASS_Role = "Role";

        private const string PROP_Description = "Description";
        #endregion

        #region public accessors for ECClass Information
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // Role.Create is the instance factory, and the base class is taken from
                    // ECNamedEntityEmbeddedBinder.Class.
                    s_class = ModelLightweightClass.Create<Role>(CLASS_Role, ECNamedEntityEmbeddedBinder.Class, Role.Create);
                    // Method groups are passed directly because these handlers already take object
                    // and cast inside.
                    s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    LightweightStringType lightweightType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    s_class.Add(new LightweightProperty(PROP_Description, lightweightType, PropertyIndex.Description));
                }

                return s_class;
            }
        }
        #endregion

        #region public helper methods
        private enum PropertyIndex
        {
            Description = 0,
        }

        /// <summary>
        /// propertyData is the boxed PropertyIndex registered with Description; any other index
        /// reads as string.Empty.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, ECInstances.IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Description:
                    return (instanceData as Role).Description;
            }
            return string.Empty;
        }
        /// <summary>
        /// Writes Description for its index; other indexes are ignored.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, ECInstances.IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Description:
                    (instanceData as Role).Description = value;
                    break;
            }
        }

        /// <summary>
        /// Only the backward Category___Role relationship has a holder, ParentCategoryHolder. The
        /// direct cast throws InvalidCastException when instance is not a Role, where an as cast
        /// would give null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            if (relation.RelationshipClass.Name == ECRelationships.Category___Role__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                return ((Role)instance).ParentCategoryHolder;

            return holder;
        }

        /// <summary>
        /// Stores the parent Category holder for that same single case; otherwise the call has no
        /// effect.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == ECRelationships.Category___Role__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                ((Role)instance).ParentCategoryHolder = holder;
        }
        #endregion
    }

    public class ECRoleSetOverridesBinder //DO NOT derive from IECCLassRegistrar since binding is custom built -- inherits ECClassBinder
    {
        #region private data members
        private static ModelLightweightClass s_class = null;
        #endregion

        #region private constants
        private const string CLASS_RoleSetOverrides = "RoleSetOverrides";
        #endregion

        #region public accessors for ECClass Information
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // Base class is ECRoleSetBaseBinder.Class; only holder delegates are added on
                    // this class.
                    s_class = ModelLightweightClass.Create<RoleSetOverrides>(CLASS_RoleSetOverrides, ECRoleSetBaseBinder.Class, RoleSetOverrides.Create);
                    s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return s_class;
            }
        }
        #endregion

        #region public helper methods
        /// <summary>
        /// Backward AnnotationGroupReference__RoleSetOverrides returns the owning reference's
        /// holder, and forward RoleSetOverrides__RoleSet returns RolesHolder. A wrong direction
        /// breaks out of the switch and returns null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            switch (relation.RelationshipClass.Name)
            {
                case ECRelationships.AnnotationGroupReference__RoleSetOverrides__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        return (instance as RoleSetOverrides).AnnotationGroupReferenceHolder;
                    break;
                case ECRelationships.RoleSetOverrides__RoleSet__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                        return (instance as RoleSetOverrides).RolesHolder;
                    break;
                default:
                    break;
            }
            return holder;
        }

        /// <summary>
        /// Assigns to the same member GetObjectHolder reads for each case; unmatched relationships
        /// or directions change nothing.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case ECRelationships.AnnotationGroupReference__RoleSetOverrides__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        (instance as RoleSetOverrides).AnnotationGroupReferenceHolder = holder;
                    break;
                case ECRelationships.RoleSetOverrides__RoleSet__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                        (instance as RoleSetOverrides).RolesHolder = holder;
                    break;
                default:
                    break;
            }
        }
        #endregion
    }
}
