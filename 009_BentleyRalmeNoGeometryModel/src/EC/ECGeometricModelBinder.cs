/*
 * Builds, once and on demand, the lightweight EC class named "GeometricModel", whose new instances
 * come from GeometricModel.Create and whose base class is the data-set model class. It registers
 * two string properties and then wires two pairs of delegates to the shared static m_class, which
 * every later caller gets back from Class. The holder delegates turn a relationship class name,
 * and for three name sets also its direction, into one holder property of the GeometricModel. The
 * list delegates serve only the model-to-model reference relationship, choosing ReferenceModelList
 * or ParentModelList by direction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.Civil.RoadwayDesigner.Interface;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Has only static state and static members, so all instances share the one lightweight class
    /// held in m_class.
    /// </summary>
    public class ECGeometricModelBinder
    {
        #region Construction
        /// <summary>
        /// Each value is stored as the propertyData of a LightweightProperty and handed back to the
        /// string delegates. Numbering starts at 1, so SurfaceNamePrefix is 1 and
        /// LinearFeatureNamePrefix is 2.
        /// </summary>
        private enum PropertyIndex
        {            
            SurfaceNamePrefix = 1,
            LinearFeatureNamePrefix = 2,
        }

        /// <summary>
        /// ECGeometricModelBinder constructor
        /// </summary>
        public ECGeometricModelBinder()
        {
        }
        #endregion
        #region ECGeometricModel
        /// <summary>
        /// Stays null until the first read of Class, then holds the single shared class definition.
        /// </summary>
        private static ModelLightweightClass m_class;

        // Property names
        private const string PROP_GeometricModel_Name                       = "Name";
        /// <summary>
        /// The property names below are the EC-side names; only the two prefix names are registered
        /// in Class.
        /// </summary>
        private const string PROP_GeometricModel_Description                = "Description";
        /// <summary>
        /// Registered as the EC property "LinearFeatureNamePrefix" with index
        /// LinearFeatureNamePrefix.
        /// </summary>
        private const string PROP_GeometricModel_LinearFeatureNamePrefix    = "LinearFeatureNamePrefix";
        /// <summary>
        /// Registered as the EC property "SurfaceNamePrefix" with index SurfaceNamePrefix.
        /// </summary>
        private const string PROP_GeometricModel_SurfaceNamePrefix          = "SurfaceNamePrefix";

        /// <summary>
        /// Get this instance of the class binder for the GeometricModel class
        /// </summary>
        public static ModelLightweightClass Class
        {           
            // The first call builds the class, adds its properties and sets its delegates, in that
            // order. Every later call skips the block and returns the cached object.
            get
            {                               
                // Lazy instantiation
                if (null == m_class)
                {                
                    // create the lightweight class
                    m_class = ModelLightweightClass.Create<GeometricModel>("GeometricModel", ECClassBinder<ECDataSetModelBinder>.Class, () => GeometricModel.Create ());

                    // Set up the delegates for the primitive (string) properties
                    LightweightStringType stringType = new LightweightStringType (GetStringDelegate, SetStringDelegate);

                    // Define the properties                    
                    LightweightProperty prop = new LightweightProperty(PROP_GeometricModel_SurfaceNamePrefix, stringType, PropertyIndex.SurfaceNamePrefix);
                    // Adds the property to the class so it appears in its property set.
                    m_class.Add (prop);
              
                    // Reuses the same stringType, so both prefix properties go through the same
                    // pair of string delegates, and only the PropertyIndex passed as propertyData
                    // tells them apart.
                    prop = new LightweightProperty (PROP_GeometricModel_LinearFeatureNamePrefix, stringType, PropertyIndex.LinearFeatureNamePrefix);
                    m_class.Add (prop);
              
                    // Set up the delegates for the object holders
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
              
                    // Set up the binding and dumping handlers for object lists
                    m_class.SetObjectListDelegates (SetObjectList, GetObjectList);
                }            
                
                // Returns the cached class, whether it was built on this call or on an earlier
                // one.
                return m_class;

            }
        }        
        
        /// <summary>
        /// Delegate to set the string value of a given property
        /// </summary>
        private static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
        }

        /// <summary>
        /// Delegate to get the string value of a given property
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return "";            
        }        

        /// <summary>
        /// Delegate handler to get an IObjectHolder
        /// Get the appropriate sub-component. If the relationship does no need something because it received an
        /// enumeration instead, this routine does not have to handle it.
        /// </summary>
        /// <param name="instance">the object instance</param>
        /// <param name="relation">the relation</param>
        /// <returns>The IObjectHolder subobject, or NULL for none</returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // Stays null, so any relationship name not matched below, or a non-forward direction
            // in the last three cases, yields null.
            IObjectHolder holder = null;

            // Matching is on the exact relationship class name. The first eleven cases ignore
            // direction, so both directions of those relationships return the same holder.
            switch (relation.RelationshipClass.Name)
            {
                // Each case casts the instance to GeometricModel and returns the holder that backs
                // this relationship.
                case "GeometricModel__PlanSpace":
                    return (instance as GeometricModel).PlanSpaceHolder;

                case "GeometricModel__DynamicCrossSectionSpace":
                    return (instance as GeometricModel).DynamicCrossSectionSpaceHolder;

                case "GeometricModel__ThreeDSpace":
                    return (instance as GeometricModel).ThreeDSpaceHolder;

                case "GeometricModel__CorridorSet":
                    return (instance as GeometricModel).CorridorSetHolder;

                // Relationships whose names begin with "GeometricContainer__" are answered here as
                // well, using the GeometricModel's own name-set holders.
                case "GeometricContainer__GeometricComponentNameSet":
                    return (instance as GeometricModel).GeometricComponentNameSetHolder;

                case "GeometricContainer__PointEntityNameSet":
                    return (instance as GeometricModel).PointEntityNameSetHolder;

                case "GeometricContainer__LinearEntityNameSet":
                    return (instance as GeometricModel).LinearEntityNameSetHolder;

                case "GeometricContainer__SurfaceEntityNameSet":
                    return (instance as GeometricModel).SurfaceEntityNameSetHolder;

                case "GeometricContainer__SolidEntityNameSet":
                    return (instance as GeometricModel).SolidEntityNameSetHolder;

                case "GeometricContainer__CellEntityNameSet":
                    return (instance as GeometricModel).CellEntityNameSetHolder;

                case "GeometricContainer__FeaturizedEntityNameSet":
                    return (instance as GeometricModel).FeaturizedEntityNameSetHolder;

                case "GeometricModel__SuperElevationSectionNameSet":
                    // Only the Forward direction is mapped. Any other direction breaks out and
                    // returns the null holder.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return (instance as GeometricModel).SuperElevationSectionNameSetHolder;
                    break;

                case "GeometricModel__CantEntityNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return (instance as GeometricModel).CantEntityNameSetHolder;
                    break;

                case "GeometricModel__SightVisibilitySectionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return (instance as GeometricModel).SightVisibilitySectionNameSetHolder;
                    break;
            }

            // Reached only when no case returned: for an unknown name, or for a non-forward
            // direction on the three direction-checked name sets.
            return holder;
        }

        /// <summary>
        /// Delegate handler to set the IObjectHolder
        /// </summary>
        /// <param name="instance">the object instance</param>
        /// <param name="relation">the relation</param>
        /// <param name="holder">the holder for the sub-component</param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Mirrors GetObjectHolder case for case, so a holder that is set can be read back
            // under the same name and direction. A holder for an unlisted name is dropped without
            // error.
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricModel__PlanSpace":
                    (instance as GeometricModel).PlanSpaceHolder = holder;
                    break;

                case "GeometricModel__DynamicCrossSectionSpace":
                    (instance as GeometricModel).DynamicCrossSectionSpaceHolder = holder;
                    break;

                case "GeometricModel__ThreeDSpace":
                    (instance as GeometricModel).ThreeDSpaceHolder = holder;
                    break;

                case "GeometricModel__CorridorSet":
                    (instance as GeometricModel).CorridorSetHolder = holder;
                    break;

                case "GeometricContainer__GeometricComponentNameSet":
                    (instance as GeometricModel).GeometricComponentNameSetHolder = holder;
                    break;

                case "GeometricContainer__PointEntityNameSet":
                    (instance as GeometricModel).PointEntityNameSetHolder = holder;
                    break;

                case "GeometricContainer__LinearEntityNameSet":
                    (instance as GeometricModel).LinearEntityNameSetHolder = holder;
                    break;

                case "GeometricContainer__SurfaceEntityNameSet":
                    (instance as GeometricModel).SurfaceEntityNameSetHolder = holder;
                    break;

                case "GeometricContainer__SolidEntityNameSet":
                    (instance as GeometricModel).SolidEntityNameSetHolder = holder;
                    break;

                case "GeometricContainer__CellEntityNameSet":
                    (instance as GeometricModel).CellEntityNameSetHolder = holder;
                    break;

                case "GeometricContainer__FeaturizedEntityNameSet":
                    (instance as GeometricModel).FeaturizedEntityNameSetHolder = holder;
                    break;

                case "GeometricModel__SuperElevationSectionNameSet":
                    // A holder passed for any direction other than Forward is not stored. This
                    // matches the getter, which returns null for that direction.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        (instance as GeometricModel).SuperElevationSectionNameSetHolder = holder;
                    break;

                case "GeometricModel__CantEntityNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        (instance as GeometricModel).CantEntityNameSetHolder = holder;
                    break;

                case "GeometricModel__SightVisibilitySectionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        (instance as GeometricModel).SightVisibilitySectionNameSetHolder = holder;
                    break;
            }
        }        

        /// <summary>
        /// Delegate handler to get an IList of object instances for a relationship
        /// </summary>
        /// <param name="instance">the object instance</param>
        /// <param name="relation">the relation</param>
        /// <returns>The IList list of objects for that relation</returns>
        private static IList GetObjectList (object instance, DirectedRelationship relation)
        {
            // Stays null for every relationship other than the model reference relationship.
            IList theList = null;

            // Only one relationship class is served by list, namely a GeometricModel relating to
            // other GeometricModels.
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricModel__GeometricModel_Reference":
                    // Forward yields ReferenceModelList. For example, a forward request on
                    // "GeometricModel__GeometricModel_Reference" returns that list from the
                    // instance.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        theList = (instance as GeometricModel).ReferenceModelList;
                    // Backward yields ParentModelList. The two checks are independent, so a
                    // direction that is neither leaves theList null.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        theList = (instance as GeometricModel).ParentModelList;
                    break;
            }

            // Null tells the caller that this instance keeps no list for the relationship.
            return theList;
        }

        /// <summary>
        /// Delegate handler to set an IList of object instances for a relationship
        /// </summary>
        /// <param name="instance">the object instance</param>
        /// <param name="relation">the relation</param>
        /// <param name="list">the list of objects for that relation</param>
        private static void SetObjectList (object instance, DirectedRelationship relation, IList list)
        {
            // Uses the same name and direction rules as GetObjectList, so a stored list is read
            // back from the same property. Lists for other relationships are ignored.
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricModel__GeometricModel_Reference":
                    // Forward stores the list as ReferenceModelList.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        (instance as GeometricModel).ReferenceModelList = list;
                    // Backward stores the list as ParentModelList.
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        (instance as GeometricModel).ParentModelList = list;
                    break;
            }
        }

        #endregion
    }
}
