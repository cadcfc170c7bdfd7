/*
 * Binds the RoleSet types to lightweight EC classes. ECRoleSetBaseBinder uses the ECClassBinder
 * base to create RoleSetBase as an abstract class over the ECEntityBinder base, with a private
 * concrete substitute as its factory. It also gives that class the forward RoleSetBase__Role list
 * of roles. ECRoleSetBinder lazily builds the RoleSet class on top of that base class and adds two
 * single-object links: backward to an AnnotationGroup and forward to an AnnotationDefinition. The
 * handlers match the relationship class name and direction and read or write one member.
 */
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using ECInstances = Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    public class ECRoleSetBaseBinder : ECClassBinder<ECRoleSetBaseBinder>
    {
        #region private constants
        private const string CLASS_RoleSetBase = "RoleSetBase";
        #endregion

        #region protected overrides of per class data
        protected override string ClassName { get { return CLASS_RoleSetBase; } }

        protected override void DoCreateClass()
        {
            // Instances made through this abstract class come from UnknownSubstitute.Create.
            CreateAbstractClass<RoleSetBase, UnknownSubstitute>(ECEntityBinder.Class, UnknownSubstitute.Create);
        }

        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            // Only list delegates are set on the base class; RoleSet attaches its holder delegates
            // to its own class.
            lwClass.SetObjectListDelegates(SetObjectListHandler, GetObjectListHandler);
        }
        #endregion

        #region protected method implementations
        /// <summary>
        /// Concrete RoleSetBase with nothing added, serving as the factory product for the abstract
        /// class.
        /// </summary>
        private sealed class UnknownSubstitute : RoleSetBase
        {
            internal UnknownSubstitute()
            {
            }

            internal static UnknownSubstitute Create()
            {
                return new UnknownSubstitute();
            }
        }
        #endregion

        #region private static handlers
        /// <summary>
        /// Matches the relationship by the literal name RoleSetBase__Role rather than an
        /// ECRelationships constant, so a rename of that relationship must be mirrored here and in
        /// GetObjectListHandler. Only the forward direction stores the list, into
        /// RolesListForDelegates.
        /// </summary>
        private static void SetObjectListHandler(object instance, DirectedRelationship relation, System.Collections.IList list)
        {
            RoleSetBase thisInstance = instance as RoleSetBase;
            if (!(relation.RelationshipClass.Name == "RoleSetBase__Role" &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
                return;

            thisInstance.RolesListForDelegates = list;
        }

        /// <summary>
        /// Returns RolesListForDelegates for that same forward relationship and null for every
        /// other request.
        /// </summary>
        private static System.Collections.IList GetObjectListHandler(object instance, DirectedRelationship relation)
        {
            RoleSetBase thisInstance = instance as RoleSetBase;
            if (!(relation.RelationshipClass.Name == "RoleSetBase__Role" &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
                return null;

            return thisInstance.RolesListForDelegates;
        }
        #endregion
    }

    public class ECRoleSetBinder //DO NOT derive from IECCLassRegistrar since binding is custom built -- inherits ECClassBinder
    {
        #region private data members
        private static ModelLightweightClass s_class = null;
        #endregion

        #region private constants
        private const string CLASS_RoleSet = "RoleSet";
        #endregion

        #region public accessors for ECClass Information
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The base class comes from ECRoleSetBaseBinder.Class, and RoleSet.Create is
                    // the instance factory.
                    s_class = ModelLightweightClass.Create<RoleSet>(CLASS_RoleSet, ECRoleSetBaseBinder.Class, RoleSet.Create);
                    s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return s_class;
            }
        }
        #endregion

        #region public helper methods
        private enum PropertyIndex
        {
            Roles = 0
        }

        /// <summary>
        /// Backward AnnotationGroup__RoleSet gives the owning AnnotationGroup's holder, and forward
        /// RoleSet__AnnotationDefinition gives AnnotationDefinitionHolder; any other combination
        /// returns null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            switch (relation.RelationshipClass.Name)
            {
                case ECRelationships.AnnotationGroup__RoleSet__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        return (instance as RoleSet).AnnotationGroupHolder;
                    break;
                case ECRelationships.RoleSet__AnnotationDefinition__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                        return (instance as RoleSet).AnnotationDefinitionHolder;
                    break;
                default:
                    break;
            }
            return holder;
        }

        /// <summary>
        /// Assigns to the same members for the same two cases; other relationships or directions
        /// leave the RoleSet unchanged.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case ECRelationships.AnnotationGroup__RoleSet__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        (instance as RoleSet).AnnotationGroupHolder = holder;
                    break;
                case ECRelationships.RoleSet__AnnotationDefinition__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                        (instance as RoleSet).AnnotationDefinitionHolder = holder;
                    break;
                default:
                    break;
            }
        }
        #endregion
    }
}
