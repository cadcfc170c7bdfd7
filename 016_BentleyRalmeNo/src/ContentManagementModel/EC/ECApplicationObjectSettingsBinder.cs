/*
 * Registers the abstract ApplicationObjectSettings EC class through the shared ECClassBinder base.
 * ClassName names the class. DoCreateClass creates it over the ECEntityBinder base, with a private
 * concrete substitute as the instance factory. SetupClass then attaches the delegates and one
 * string property. Each delegate checks a relationship class name and direction and then reads or
 * writes one member of the instance. Two forward GeometryAspect relationships are served: an older
 * one as a named list and a V2 one as a list with properties. Alongside them are a backward parent
 * ObjectSettings holder and a forward AnnotationGroupReference list routed through methods on the
 * instance.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using ECInstances = Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    public sealed class ECApplicationObjectSettingsBinder : ECClassBinder<ECApplicationObjectSettingsBinder>
    {
        #region private constants
        private const string CLASS_ApplicationObjectSettings = "ApplicationObjectSettings";

        private const string PROP_ApplicationObjectSettingsProviderName = "ApplicationObjectSettingsProviderName";
        #endregion

        #region protected overrides of per class data
        protected override string ClassName { get { return CLASS_ApplicationObjectSettings; } }

        protected override void DoCreateClass()
        {
            // Instances created through this abstract class come from UnknownSubstitute.Create,
            // the concrete subclass declared below.
            CreateAbstractClass<ApplicationObjectSettings, UnknownSubstitute>(ECEntityBinder.Class, UnknownSubstitute.Create);
        }

        /// <summary>
        /// Four kinds of relationship delegates are installed here, and each kind answers only the
        /// relationship names checked in its own handlers.
        /// </summary>
        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            lwClass.SetNamedObjectListDelegates(SetNamedObjectList, GetNamedObjectList);
            lwClass.SetObjectListWithPropertiesDelegates(SetObjectList, GetObjectList);
            lwClass.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
            // These lambdas cast with as so the typed handlers below receive an
            // ApplicationObjectSettings.
            lwClass.SetObjectListDelegates(
                                (object instance, DirectedRelationship relation, System.Collections.IList list) => SetObjectListHandler(instance as ApplicationObjectSettings, relation, list),
                                (object instance, DirectedRelationship relation) => GetObjectListHandler(instance as ApplicationObjectSettings, relation));

            LightweightStringType lightweightType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
            // PropertyIndex.ProviderName is stored with the property and handed back to the string
            // delegates as propertyData.
            lwClass.Add(new LightweightProperty(PROP_ApplicationObjectSettingsProviderName, lightweightType, PropertyIndex.ProviderName));
        }
        #endregion

        #region protected method implementations
        /// <summary>
        /// Concrete subclass with no members of its own, giving the abstract class a factory that
        /// can build an instance.
        /// </summary>
        private sealed class UnknownSubstitute : ApplicationObjectSettings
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

        #region public helper methods
        private enum PropertyIndex
        {
            ProviderName = 0,
        }

        /// <summary>
        /// Any index other than ProviderName returns string.Empty; arrayIndex and propVal are not
        /// consulted.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, ECInstances.IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.ProviderName:
                    return (instanceData as ApplicationObjectSettings).ProviderName;
            }
            return string.Empty;
        }

        /// <summary>
        /// Writes ProviderName for its index and ignores any other index.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, ECInstances.IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.ProviderName:
                    (instanceData as ApplicationObjectSettings).ProviderName = value;
                    break;
            }
        }

        /// <summary>
        /// Serves only the forward ApplicationObjectSettings__GeometryAspect relationship, as an
        /// INamedList; any other relationship, or the backward direction, returns null.
        /// </summary>
        public static INamedList GetNamedObjectList(object instance, DirectedRelationship relation)
        {
            INamedList list = null;
            if (relation.RelationshipClass.Name == ECRelationships.ApplicationObjectSettings__GeometryAspect__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                list = (instance as ApplicationObjectSettings).GeometryAspectList;

            return list;
        }

        public static void SetNamedObjectList(object instance, DirectedRelationship relation, INamedList list)
        {
            if (relation.RelationshipClass.Name == ECRelationships.ApplicationObjectSettings__GeometryAspect__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                (instance as ApplicationObjectSettings).GeometryAspectList = list;
        }

        /// <summary>
        /// Same pattern for the V2 relationship, but backed by GeometryAspectListNew rather than
        /// GeometryAspectList, so the two relationships keep separate lists.
        /// </summary>
        public static IListWithProperties GetObjectList(object instance, DirectedRelationship relation)
        {
            IListWithProperties list = null;
            if (relation.RelationshipClass.Name == ECRelationships.ApplicationObjectSettings__GeometryAspect_V2__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                list = (instance as ApplicationObjectSettings).GeometryAspectListNew;

            return list;
        }

        public static void SetObjectList(object instance, DirectedRelationship relation, IListWithProperties list)
        {
            if (relation.RelationshipClass.Name == ECRelationships.ApplicationObjectSettings__GeometryAspect_V2__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                (instance as ApplicationObjectSettings).GeometryAspectListNew = list;
        }

        /// <summary>
        /// Backward means this settings object is the target of
        /// ObjectSettings__ApplicationObjectSettings, so the parent ObjectSettings holder is
        /// returned; in every other case holder stays null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            if (relation.RelationshipClass.Name == ECRelationships.ObjectSettings__ApplicationObjectSettings__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                return (instance as ApplicationObjectSettings).ParentObjectSettingsHolder;

            return holder;
        }

        /// <summary>
        /// Stores the parent holder for that same single case; any other relationship or direction
        /// leaves the instance unchanged.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == ECRelationships.ObjectSettings__ApplicationObjectSettings__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                (instance as ApplicationObjectSettings).ParentObjectSettingsHolder = holder;
        }

        /// <summary>
        /// For the forward GeometryAspect__AnnotationGroupReference relationship, the list is not
        /// stored directly but passed to BindAnnotationGroupReferences, so that method decides what
        /// the instance keeps.
        /// </summary>
        private static void SetObjectListHandler(ApplicationObjectSettings instance, DirectedRelationship relation, System.Collections.IList list)
        {
            if (!(relation.RelationshipClass.Name == ECRelationships.GeometryAspect__AnnotationGroupReference__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
                return;

            instance.BindAnnotationGroupReferences(list);
        }

        /// <summary>
        /// Returns whatever GrabAnnotationGroupReferences gives for that same relationship, and
        /// null for anything else.
        /// </summary>
        private static System.Collections.IList GetObjectListHandler(ApplicationObjectSettings instance, DirectedRelationship relation)
        {
            if (!(relation.RelationshipClass.Name == ECRelationships.GeometryAspect__AnnotationGroupReference__NamedRelationshipClass.Name &&
                relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
                return null;

            return instance.GrabAnnotationGroupReferences();
        }
        #endregion
    }
}
