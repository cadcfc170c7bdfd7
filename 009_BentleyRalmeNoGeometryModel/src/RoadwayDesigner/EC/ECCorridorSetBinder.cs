/*
 * Builds the lightweight schema class "CorridorSet" once, on first access, on top of the entity
 * class, and attaches delegates that read and write CorridorSet instances. The one string property
 * is matched by its name, not by its index. The "CorridorSet__Corridor" relationship maps to the
 * set's corridor list only in the forward direction. The holder delegates store or return nothing
 * for any relationship.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;
using System.Collections;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    /// <summary>
    ///  Class to register the ECClass 'CorridorSet' with the ECSchemaService.
    ///  The class is derived from the base class 'ECEntity' and adds additional 
    ///  properties specific for the ECClass 'CorridorSet'.
    /// </summary>
    public class ECCorridorSetBinder
        {
        //-----------------------------
        // ECClass definition constants
        //-----------------------------
        private const string CLASS_CorridorSet = "CorridorSet";

        private const string PROP_CorridorSet_CrossSectionEntities = "CorridorSet_CrossSectionEntities";

        //-----------------------
        // public class properties
        //-----------------------

        private static ModelLightweightClass m_class;

        /// <summary>
        ///   <para>
        ///     Gets the ECClass definition for the lightweight ECClass CorridorSet.
        ///   </para>
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The first get builds the class and keeps it in the static field. Every later get
                // returns that same cached object.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<CorridorSet>(CLASS_CorridorSet, ECClassBinder<Model.EC.ECEntityBinder>.Class, CorridorSet.Create);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);

                    // One string type serves the property. Its get and set delegates choose the
                    // property by comparing names, so the index passed below is not read by them.
                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);

                    // PropertyIndex.CrossSectionEntities is stored as the property data. Both
                    // string delegates ignore it and compare propVal.Property.Name with the
                    // constant instead.
                    IECProperty ecPropertyOutput = new LightweightProperty(PROP_CorridorSet_CrossSectionEntities, stringType, PropertyIndex.CrossSectionEntities);
                    m_class.Add(ecPropertyOutput);
                    }

                return m_class;
                }
            }

        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // A direct cast is used here, so an instance that is not a CorridorSet throws
            // InvalidCastException. The list and holder delegates use "as" instead.
            var corridorSet = (CorridorSet)instanceData;

            if (propVal.Property.Name == PROP_CorridorSet_CrossSectionEntities)
                {
                return corridorSet.CrossSectionEntities;
                }

            // For any other property name the getter returns an empty string rather than null.
            return String.Empty;
            }

        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            var corridorSet = (CorridorSet)instanceData;

            // A value for any other property name is dropped without an error.
            if (propVal.Property.Name == PROP_CorridorSet_CrossSectionEntities)
                {
                corridorSet.CrossSectionEntities = value;
                }
            }

        //------------------------------------------------------------------------------------------------------
        // Get ObjectList for a graph
        //------------------------------------------------------------------------------------------------------
        private static IList GetObjectList(object instance, DirectedRelationship relation)
            {
            IList list = null;

            // The list is returned only for "CorridorSet__Corridor" in the forward direction. A
            // backward request or any other relationship name gives null.
            if (relation.RelationshipClass.Name == "CorridorSet__Corridor")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    list = (instance as CorridorSet).CorridorListHolder;
                    }
                }
            return list;
            }

        //------------------------------------------------------------------------------------------------------
        // Set ObjectList for a graph
        //------------------------------------------------------------------------------------------------------
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
            {
            // Same rule as the getter: only a forward "CorridorSet__Corridor" replaces the
            // corridor list. Any other relationship leaves the set unchanged.
            if (relation.RelationshipClass.Name == "CorridorSet__Corridor")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    (instance as CorridorSet).CorridorListHolder = list;
                    }
                }
            }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            var corridorSet = instance as CorridorSet;
            if (corridorSet != null)
                {
                // The switch has only a default branch, so the method returns null for every
                // relationship once the instance is confirmed as a CorridorSet.
                switch (relation.RelationshipClass.Name)
                    {
                    default:
                        break;
                    }
                }
            return null;
            }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            var corridorSet = instance as CorridorSet;
            if (corridorSet != null)
                {
                // No case stores the holder, so it is discarded for every relationship.
                switch (relation.RelationshipClass.Name)
                    {
                    default:
                        break;
                    }
                }
            }

        #region Property Access

        /// <summary>
        /// Access struct to access ECProperties by the name.
        /// </summary>
        private enum PropertyIndex
            {
            /// <summary>
            /// Zero is stored as property data when the property is built, but the string delegates
            /// never read it.
            /// </summary>
            CrossSectionEntities = 0,
            }

        #endregion
        }
    }
