/*
 * Builds and caches the lightweight EC class "LongSectionSpace" on top of the section space class
 * and binds it to LongSectionSpace objects. It registers one Boolean property, "HasModel", whose
 * getter and setter read and write the object's HasNoModel field. It also adds list and holder
 * delegates for two relationships. HasRealModel reads the same property from the heavyweight side:
 * it checks that an instance's class maps to this lightweight class, then negates the stored
 * value.
 */
using System;
using System.Collections.Generic;

using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECLongSectionSpaceBinder
    {
        private const String CLASS_LongSectionSpace = "LongSectionSpace";

        /// <summary>
        /// Passed as the property data of the Boolean property and cast back in the delegates to
        /// decide which field to touch; the value 1 has to match between registration and those
        /// casts.
        /// </summary>
        private enum PropertyIndex
        {
            HasNoModel = 1,
        }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<LongSectionSpace>(CLASS_LongSectionSpace, ECSectionSpaceBinder.Class,
                                                                             LongSectionSpace.Create);

                    SetObjectListDelegate setList = SetObjectListHandler;
                    GetObjectListDelegate getList = GetObjectListHandler;

                    m_class.SetObjectListDelegates(setList, getList);
                    LightweightBooleanType.ValueDelegate getValue = GetBooleanDelegate;
                    LightweightBooleanType.SetDelegate setValue = SetBooleanDelegate;

                    LightweightBooleanType booleanType = new LightweightBooleanType(getValue, setValue);
                    // The schema property is named HasModel, while its index and the bound field
                    // are HasNoModel, so the stored value is the HasNoModel flag unchanged.
                    m_class.Add (new LightweightProperty (PROP_LongSectionSpace_HasModel, booleanType, PropertyIndex.HasNoModel));

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }

        private const String PROP_LongSectionSpace_HasModel = "HasModel";

        /// <summary>
        /// An instance whose heavyweight class does not map to this lightweight class returns false
        /// without any property being read. Otherwise the result is the negation of HasNoModel:
        /// HasNoModel false gives true, and true gives false.
        /// </summary>
        static public Boolean HasRealModel(IECInstance instance)
        {
            if (ModelLightweightClass.GetFromHeavyweight (instance.ClassDefinition) != Class)
                return false;

            // The unboxing cast requires NativeValue to hold a Boolean.
            Boolean isModel = (Boolean)instance[PROP_LongSectionSpace_HasModel].NativeValue;

            return isModel == false;
        }

        #region LightweightNativeInstance methods

        private static void SetBooleanDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, Boolean value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;

            if (index == PropertyIndex.HasNoModel)
                (instanceData as LongSectionSpace).HasNoModel = value;
        }
        /// <summary>
        /// Any index other than HasNoModel reads as false.
        /// </summary>
        private static Boolean GetBooleanDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PropertyIndex index = (PropertyIndex)propertyData;

            if (index == PropertyIndex.HasNoModel)
                return (instanceData as LongSectionSpace).HasNoModel;

            return false;
        }
        #endregion

        #region ECO Specific methods
        /// <summary>
        /// Only GeometricSpace__GeometricEntity_Explicit is handled, in either direction; other
        /// relationships are ignored on set and read as null.
        /// </summary>
        private static void SetObjectListHandler(Object instance, DirectedRelationship relation, System.Collections.IList list)
        {
            LongSectionSpace linEntity = instance as LongSectionSpace;

            if (relation.RelationshipClass.Name == "GeometricSpace__GeometricEntity_Explicit")
            {
                linEntity.ExplicitList = list;
            }
        }

        private static System.Collections.IList GetObjectListHandler(Object instance, DirectedRelationship relation)
        {
            LongSectionSpace linEntity = instance as LongSectionSpace;

            if (relation.RelationshipClass.Name == "GeometricSpace__GeometricEntity_Explicit")
            {
                return linEntity.ExplicitList;
            }

            return null;
        }

        /// <summary>
        /// Holder for LongSectionSpace__ProfilePointEntityInSectionNameSet in either direction;
        /// everything else yields null.
        /// </summary>
        private static IObjectHolder GetObjectHolder (Object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;

            if (relation.RelationshipClass.Name == "LongSectionSpace__ProfilePointEntityInSectionNameSet")
            {
                return (instance as LongSectionSpace).ProfilePointEntityNameSetHolder;
            }

            return holder;
        }
        private static void SetObjectHolder (Object instance, DirectedRelationship relation, IObjectHolder holder)
        {

            if (relation.RelationshipClass.Name == "LongSectionSpace__ProfilePointEntityInSectionNameSet")
            {
                (instance as LongSectionSpace).ProfilePointEntityNameSetHolder = holder;
            }
        }
        #endregion
    }

}
