using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry.EC;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
    {
    /// <summary>
    /// 
    ///   Class to register the ECClass 'CorridorRule' with the ECSchemaService.
    ///   The class is derived from the base class 'ECEnhancedCompositeModelElement'
    /// and adds additional properties specific for the ECClass 'CorridorRule'.
    /// </summary>
    public class ECBaseCorridorRuleBinder
        {
        //-----------------------------
        // ECClass definition constants
        //-----------------------------
        private static ModelLightweightClass m_class;

        /// <summary>
        /// This name, and the property names below, are the identifiers stored in the schema;
        /// changing them breaks reading of existing data.
        /// </summary>
        private const string CLASS_BaseCorridorRule = "BaseCorridorRule";
        private const string PROP_BaseCorridorRule_UseActiveDesignProfile = "BaseCorridorRule_UseActiveDesignProfile";
        private const string PROP_BaseCorridorRule_Perpendicular = "BaseCorridorRule_Perpendicular";

        /// <summary>
        /// The private constructor keeps the binder static-only.
        /// </summary>
        private ECBaseCorridorRuleBinder()
            {
            }

        //-----------------------
        // public class properties
        //-----------------------

        /// <summary>
        ///   <para>
        ///     Gets the ECClass definition for the lightweight ECClass CorridorRule.
        ///   </para>
        /// </summary>
        /// <remarks>
        ///   The method is called when the ECSchema is needed for an ECClass.
        ///   It e.g. happens when a desired class is not found in the active ECSchema of the application
        ///   and an automatic schema upgrade / import is attempted.
        /// </remarks>
        /// <example>
        ///   The following code will trigger that the ECClass is reaturned to the caller:
        ///   <code>
        ///     <![CDATA[
        ///        var instance = GetInstanceByIdStatement.QueryFirst(queryId, idString) as ECElementInstance;
        ///        if (instance == null)
        ///            {
        ///            return null;
        ///            }
        ///        var managedInstance = instance.GetLightweightInstance();
        ///   
        ///        var corridorRule = managedInstance as BaseCorridorRule;
        ///        if (corridorRule == null)
        ///            {
        ///           return null;
        ///            }
        ///     ]]>
        ///   </code>
        /// </example>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The class is abstract, so no instance is created from this class itself;
                    // concrete rules such as LinearTemplateRule derive from it.
                    m_class = ModelLightweightClass.CreateAbstract<BaseCorridorRule>(CLASS_BaseCorridorRule, ECClassBinder<ECEnhancedRuleBinder>.Class);
      
                    // One Boolean type serves both properties; the PropertyIndex value chooses the
                    // field in the shared delegates.
                    LightweightBooleanType useActiveDesignProfileType = new LightweightBooleanType(GetBoolDelegate, SetBoolDelegate);

                    IECProperty ecPropertyOutut;

                    ecPropertyOutut = new LightweightProperty(PROP_BaseCorridorRule_UseActiveDesignProfile, useActiveDesignProfileType, PropertyIndex.UseActiveDesignProfile);
                    m_class.Add(ecPropertyOutut);

                    // Perpendicular reuses the type named for UseActiveDesignProfile; it is routed
                    // by PropertyIndex.Perpendicular.
                    ecPropertyOutut = new LightweightProperty(PROP_BaseCorridorRule_Perpendicular, useActiveDesignProfileType, PropertyIndex.Perpendicular);
                    m_class.Add(ecPropertyOutut);
                    //-----------------------

                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                    // List and holder delegates here handle relationships for all derived rule
                    // classes unless they register their own.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    }
                return m_class;
                }
            }

        //------------------------------------------------------------------------------------------------------
        // Get ObjectList for a graph
        //------------------------------------------------------------------------------------------------------
        private static IList GetObjectList(object instance, DirectedRelationship relation)
            {
            IList objectList = null;
            // Each list is owned by the rule only in the Forward direction (rule to child); the
            // Backward side of these relationships gives null.
            switch (relation.RelationshipClass.Name)
                {
                // The drops in this list hold their parent rule through the Backward side of the
                // same relationship in ECCorridorDropBinder.
                case "BaseCorridorRule__CorridorDrop":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        objectList = (instance as BaseCorridorRule).TemplateDropList;
                        }
                    break;

                case "BaseCorridorRule__ParametricConstraint":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        objectList = (instance as BaseCorridorRule).ParametricConstraintList;
                        }
                    break;

                case "BaseCorridorRule__PointControl":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        objectList = (instance as BaseCorridorRule).PointControlList;
                        }
                    break;
                }
            // Returns null for unknown relationships or wrong direction, which tells the caller
            // there is no list for this relation.
            return objectList;
            }

        //------------------------------------------------------------------------------------------------------
        // Set ObjectList for a graph
        //------------------------------------------------------------------------------------------------------
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
            {
            // The direction checks mirror GetObjectList so that a list read from a file goes back
            // into the same property.
            switch (relation.RelationshipClass.Name)
                {
                // The incoming list is assigned directly, replacing the current list.
                case "BaseCorridorRule__CorridorDrop":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        (instance as BaseCorridorRule).TemplateDropList = list;
                        }
                    break;

                case "BaseCorridorRule__ParametricConstraint":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        (instance as BaseCorridorRule).ParametricConstraintList = list;
                        }
                    break;

                case "BaseCorridorRule__PointControl":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        (instance as BaseCorridorRule).PointControlList = list;
                        }
                    break;
                }
            }
        //------------------------------------------------------------------------------------------------------
        // GetObjectHolder in schema
        //------------------------------------------------------------------------------------------------------
        /// <summary>
        ///   Returns the element holder for the provided instance.
        /// </summary>
        /// <remarks>
        ///   Element holders are used to implement the 'Proxy and Realised Object' pattern. 
        ///   For relationships that do not require being realised into objects, no holder is 
        ///   returned.
        /// </remarks>
        /// <param name="instance">
        ///   A fully realised BaseCorridorRule instance that will return the required 
        ///   optional instance.
        /// </param>
        /// <param name="relation">
        ///   The relationship for the required optional instance.
        /// </param>
        /// <returns>
        ///   The <see cref="IObjectHolder" /> instance containing the optional 
        ///   object. The default is null indicating 
        ///   that the optional object has not yet been realised.
        /// </returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            // Null is the default when the instance is not a BaseCorridorRule or the relationship
            // is not handled here.
            IObjectHolder holder = null;
            BaseCorridorRule corridorRule = instance as BaseCorridorRule;
            if (corridorRule != null)
                {
                string relName = relation.RelationshipClass.Name;

                switch (relName)
                    {
                    // The rule is the child in this relationship, so its parent corridor is
                    // reached by the Backward direction.
                    case "Corridor__BaseCorridorRule":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            {
                            return corridorRule.TargetCorridorHolder;
                            }
                        break;

                    case "BaseCorridorRule__LinearEntity_Reference":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            return corridorRule.ReferenceLinearEntityHolder;
                            }
                        break;

                    // The alias name set is the newer form of the aliases handled by the
                    // old-format case below.
                    case "BaseCorridorRule__TargetAliasNameSet":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            return corridorRule.TargetAliasNameSetHolder;
                            }
                        break;
                    //-------------------------------------------
                    // To read old dri files
                    //-------------------------------------------
                    case "BaseCorridorRule__ECXMLFragment_TargetAliases":
                        return corridorRule.DepricatedTargetAliasesHolder;

                    // These two cases have no direction check, so they answer for both Forward and
                    // Backward.
                    case "BaseCorridorRule__BaseLinEnt3dRule":
                        {
                        return corridorRule.BaseLinEnt3dRuleHolder;
                        }

                    case "BaseCorridorRule__ProfileEntity_Vertical":
                        {
                        return corridorRule.VerticalHolder;
                        }
                    }
                }
            return holder;
            }

        //------------------------------------------------------------------------------------------------------
        // SetObjectHolder in schema
        //------------------------------------------------------------------------------------------------------
        /// <summary>
        ///   Sets the element holder for the provided instance.
        /// </summary>
        /// <remarks>
        ///   Element holders are used to implement the 'Proxy and Realised Object' pattern. 
        ///   For relationships that do not require being realised into objects, no holder is 
        ///   set.
        /// </remarks>
        /// <param name="instance">
        ///   A fully realised BaseCorridorRule instance that will hold the realised 
        ///   optional instance.
        /// </param>
        /// <param name="relation">
        ///   The relationship for the realised optional instance.
        /// </param>
        /// <param name="holder">
        ///   The <see cref="IObjectHolder" /> instance containing the  
        ///   object to be added. The instance contained in the holder
        ///   may be null indicating that the optional object has not yet been realised.
        /// </param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            // A non-BaseCorridorRule instance is ignored with no error.
            BaseCorridorRule corridorRule = instance as BaseCorridorRule;
            if (corridorRule != null)
                {
                string relName = relation.RelationshipClass.Name;

                switch (relName)
                    {
                    case "Corridor__BaseCorridorRule":
                        // The direction checks must match GetObjectHolder, or a holder set during
                        // loading would not be found when it is read back.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            {
                            corridorRule.TargetCorridorHolder = holder;
                            }
                        break;

                    case "BaseCorridorRule__LinearEntity_Reference":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            corridorRule.ReferenceLinearEntityHolder = holder;
                            }
                        break;

                    case "BaseCorridorRule__TargetAliasNameSet":

                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            corridorRule.TargetAliasNameSetHolder = holder;
                            }
                        break;

                    //-------------------------------------------
                    // To read old dri files
                    //-------------------------------------------
                    case "BaseCorridorRule__ECXMLFragment_TargetAliases":
                        corridorRule.DepricatedTargetAliasesHolder = holder;
                        break;


                    // These two cases store the holder in either direction, the same as the get
                    // side.
                    case "BaseCorridorRule__BaseLinEnt3dRule":
                        corridorRule.BaseLinEnt3dRuleHolder = holder;
                        break;

                    case "BaseCorridorRule__ProfileEntity_Vertical":
                        corridorRule.VerticalHolder = holder;
                        break;
                    }
                }
            }

        /// <summary>
        ///   <para>
        ///     Processes a delegate call for retrieving the value of a specific property in a provided BaseCorridorRule instance.
        ///   </para>
        /// </summary>
        /// <param name="instanceData">
        ///   Holds the BaseCorridorRule instance that the called function is handling.
        /// </param>
        /// <param name="propertyData">
        ///   Identifies the property in the BaseCorridorRule instance whose value is requested.
        /// </param>
        /// <returns>
        ///   <para>
        ///     Retrieved value of the requested property.
        ///   </para>
        /// </returns>
        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // The cast needs propertyData to be a PropertyIndex of this class.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.UseActiveDesignProfile:
                    return (instanceData as BaseCorridorRule).UseActiveDesignProfile;

                case PropertyIndex.Perpendicular:
                    return (instanceData as BaseCorridorRule).Perpendicular;

                default:
                    // Indices with no case read as false.
                    return false;
                }
            }

        /// <summary>
        /// Sets a bool value to the specified ECProperty.
        /// </summary>
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            // Writes to unknown indices are ignored.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.UseActiveDesignProfile:
                    (instanceData as BaseCorridorRule).UseActiveDesignProfile = value;
                    break;

                case PropertyIndex.Perpendicular:
                    (instanceData as BaseCorridorRule).Perpendicular = value;
                    break;
                }
            }

        /// <summary>
        /// Indexes of the ECProperties of the class.
        /// </summary>
        private enum PropertyIndex
            {
            /// <summary>
            /// The values must stay matched to the PropertyIndex arguments given at registration.
            /// </summary>
            UseActiveDesignProfile = 0,
            Perpendicular = 1,
            }
        }
    }
