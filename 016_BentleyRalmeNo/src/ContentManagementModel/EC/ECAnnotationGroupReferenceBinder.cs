/*
 * Describes the AnnotationGroupReference object to the lightweight EC layer through a
 * ModelLightweightClass that is built on first use. Its delegates read and write one string
 * property and resolve related objects by relationship class name and direction. The EC layer
 * calls back into the private static handlers with an untyped instance; each handler casts it to
 * AnnotationGroupReference and touches one member. The relationships served are the forward link
 * to an AnnotationGroup, the backward link from a GeometryAspect owner and the forward list of
 * RoleSetOverrides; any other request yields null or is ignored.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using ECInstances = Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    public sealed class ECAnnotationGroupReferenceBinder
    {
        #region private data members
        /// <summary>
        /// Null until Class is first read; after that, the one cached class returned on every read.
        /// </summary>
        private static ModelLightweightClass s_class = null;
        #endregion

        #region private constants
        private const string CLASS_AnnotationGroupReference = "AnnotationGroupReference";
        /// <summary>
        /// Name of the single string property registered in Class; its getter and setter recognise
        /// it by PropertyIndex.Tag.
        /// </summary>
        private const string PROP_Tag = "Tag";
        #endregion

        #region public accessors for ECClass Information
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The base class comes from ECEntityBinder.Class, so that accessor runs before
                    // this class exists; AnnotationGroupReference.Create is the instance factory.
                    s_class = ModelLightweightClass.Create<AnnotationGroupReference>(CLASS_AnnotationGroupReference, ECEntityBinder.Class, AnnotationGroupReference.Create);
                    // The holder delegates take object, so these lambdas cast with as before
                    // calling the typed helpers below.
                    s_class.SetObjectHolderDelegates(
                                        (object instance, DirectedRelationship relation, IObjectHolder holder) => SetObjectHolder(instance as AnnotationGroupReference, relation, holder),
                                        (object instance, DirectedRelationship relation) => GetObjectHolder(instance as AnnotationGroupReference, relation));
                    s_class.SetObjectListDelegates(SetObjectListHandler, GetObjectListHandler);

                    // One string type carries both accessors; the PropertyIndex registered with
                    // the property tells them which field is meant.
                    LightweightStringType lightweightType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    s_class.Add(new LightweightProperty(PROP_Tag, lightweightType, PropertyIndex.Tag));
                }

                return s_class;
            }
        }
        #endregion

        #region public helper methods
        private enum PropertyIndex
        {
            Tag = 0,
        }

        /// <summary>
        /// propertyData is the boxed PropertyIndex given at registration; arrayIndex and propVal
        /// are not used, and any index other than Tag reads as string.Empty.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, ECInstances.IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Tag:
                    return (instanceData as AnnotationGroupReference).Tag;
            }
            return string.Empty;
        }
        /// <summary>
        /// A Tag index writes the value into the instance; any other index is ignored.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, ECInstances.IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Tag:
                    (instanceData as AnnotationGroupReference).Tag = value;
                    break;
            }
        }

        /// <summary>
        /// Returns the holder for one related object, or null when this class does not own the
        /// requested relationship end.
        /// </summary>
        private static IObjectHolder GetObjectHolder(AnnotationGroupReference instance, DirectedRelationship relation)
        {
            switch (relation.RelationshipClass.Name)
            {
                case ECRelationships.AnnotationGroupReference__AnnotationGroup__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                        return instance.AnnotationGroupHolder;
                    break;
                case ECRelationships.GeometryAspect__AnnotationGroupReference__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                    {
                        // Holder is reported for this relationship only when it is set and refers
                        // to a GeometryAspect; a defined holder pointing at any other type gives
                        // null.
                        if (instance.Holder.IsReferenceDefined && instance.Holder.ObjectReference is GeometryAspect)
                            return instance.Holder;
                        return null;
                    }
                    break;
                default:
                    break;
            }
            return null;
        }

        /// <summary>
        /// Unmatched relationships or directions leave the instance unchanged; the backward
        /// GeometryAspect case assigns Holder without checking what it refers to.
        /// </summary>
        private static void SetObjectHolder(AnnotationGroupReference instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case ECRelationships.AnnotationGroupReference__AnnotationGroup__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                        instance.AnnotationGroupHolder = holder;
                    break;
                case ECRelationships.GeometryAspect__AnnotationGroupReference__NamedRelationshipClass.Name:
                    if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        instance.Holder = holder;
                    break;
                default:
                    break;
            }
        }
        #endregion

        #region other private helpers
        /// <summary>
        /// Only the forward RoleSetOverrides relationship stores the list, as RolesList; every
        /// other call returns without effect.
        /// </summary>
        private static void SetObjectListHandler(object instance, DirectedRelationship relation, System.Collections.IList list)
        {
            AnnotationGroupReference thisInstance = instance as AnnotationGroupReference;
            if (!(relation.RelationshipClass.Name == ECRelationships.AnnotationGroupReference__RoleSetOverrides__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
                return;

            thisInstance.RolesList = list;
        }

        /// <summary>
        /// Returns RolesList for the one case SetObjectListHandler accepts, and null otherwise.
        /// </summary>
        private static System.Collections.IList GetObjectListHandler(object instance, DirectedRelationship relation)
        {
            AnnotationGroupReference thisInstance = instance as AnnotationGroupReference;
            if (!(relation.RelationshipClass.Name == ECRelationships.AnnotationGroupReference__RoleSetOverrides__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
                return null;

            return thisInstance.RolesList;
        }
        #endregion
    }
}
