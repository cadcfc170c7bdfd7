using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;
using System.Linq;


namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
    {
    /// <summary>
    ///   Class to register the ECClass 'ApplyTemplateCorridorRule' with the ECSchemaService.
    ///   The class is derived from the base class 'CorridorRule' and adds additional 
    ///   properties specific for the 'ApplyTemplateCorridorRule'.
    /// </summary>
    public class ECApplyTemplateCorridorRuleBinder
        {
        //-----------------------------
        // ECClass definition constants
        //-----------------------------
        private static ModelLightweightClass m_class;

        /// <summary>
        /// The ECClass name stored in the schema is "LinearTemplateRule", not the binder's name, so
        /// files are read and written under that name; renaming it breaks loading of existing data.
        /// </summary>
        private const string CLASS_ApplyTemplateCorridorRule = "LinearTemplateRule";
        private const string PROP_ApplyTemplateCorridorRule_ExteriorArc = "ApplyTemplateCorridorRule_ExteriorArc";
        private const string PROP_ApplyTemplateCorridorRule_Mirror = "ApplyTemplateCorridorRule_Mirror";
        private const string PROP_ApplyTemplateCorridorRule_Reflect = "ApplyTemplateCorridorRule_Reflect";
        /// <summary>
        /// DesignStage has a name and an index, but no property is registered for it in Class, so
        /// it is neither read nor written.
        /// </summary>
        private const string PROP_ApplyTemplateCorridorRule_DesignStage = "ApplyTemplateCorridorRule_DesignStage";

        /// <summary>
        /// The private constructor keeps the binder static-only; all access goes through Class.
        /// </summary>
        private ECApplyTemplateCorridorRuleBinder()
            {
            }

        //-----------------------
        // public class properties
        //-----------------------

        /// <summary>
        ///   <para>
        ///     Gets the ECClass definition for the lightweight ECClass ApplyTemplateCorridorRule.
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
        ///
        ///        var managedInstance = instance.GetLightweightInstance();
        ///
        ///        var corridorRule = managedInstance as ApplyTemplateCorridorRule;
        ///        if (corridorRule == null)
        ///            {
        ///            return null;
        ///            }
        ///     ]]>
        ///   </code>
        /// </example>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built once and cached. The check is not locked, so two threads that
                // reach it at the same time could each build a class.
                if (m_class == null)
                    {
                    // The base class comes from ECBaseCorridorRuleBinder.Class, so the base
                    // properties and relationship delegates are registered before these derived
                    // ones.
                    m_class = ModelLightweightClass.Create<LinearTemplateRule>(CLASS_ApplyTemplateCorridorRule, ECBaseCorridorRuleBinder.Class, LinearTemplateRule.Create);

                    // A double property has its value read and written through the static
                    // delegates below, with PropertyIndex passed back as propertyData.
                    LightweightDoubleType exteriorArcType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

                    IECProperty ecPropertyOutut = new LightweightProperty(PROP_ApplyTemplateCorridorRule_ExteriorArc, exteriorArcType, PropertyIndex.ExteriorArc);
                    m_class.Add(ecPropertyOutut);
                    //--------------------------------------

                    LightweightBooleanType mirrorType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);

                    // Mirror and Reflect share one Boolean type instance; the PropertyIndex
                    // argument is what tells the shared delegates which field to touch.
                    ecPropertyOutut = new LightweightProperty(PROP_ApplyTemplateCorridorRule_Mirror, mirrorType, PropertyIndex.Mirror);
                    m_class.Add(ecPropertyOutut);

                    ecPropertyOutut = new LightweightProperty(PROP_ApplyTemplateCorridorRule_Reflect, mirrorType, PropertyIndex.Reflect);
                    m_class.Add(ecPropertyOutut);

                    //------------------------------------------

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    //-----------------------

                    }
                return m_class;
                }
            }

        //---------------------------------------------------------------------------
        // double GetDoubleDelegate methods
        //---------------------------------------------------------------------------
        /// <summary>
        ///   <para>
        ///     Processes a delegate call for retrieving the value of a specific property in a provided CorridorRule instance.
        ///   </para>
        /// </summary>
        /// <param name="instanceData">
        ///   Holds the ApplyTemplateCorridorRule instance that the called function is handling.
        /// </param>
        /// <param name="propertyData">
        ///   Identifies the property in the ApplyTemplateCorridorRule instance whose value is requested.
        /// </param>
        /// <returns>
        ///   <para>
        ///     Retrieved value of the requested property.
        ///   </para>
        /// </returns>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // propertyData is the PropertyIndex boxed at registration, so this cast holds only for
            // properties of this class.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ExteriorArc:
                    // The "as" cast gives null for a foreign instance, and the property access
                    // would then throw.
                    return (instanceData as LinearTemplateRule).ExteriorArc;

                default:
                    // Any index other than ExteriorArc reads as 0.0 rather than failing.
                    return 0.0;

                }
            }

        //---------------------------------------------------------------------------
        // void SetDoubleDelegate methods
        //---------------------------------------------------------------------------
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            // Indices with no case are ignored, so a write to them is a silent no-op.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ExteriorArc:
                    (instanceData as LinearTemplateRule).ExteriorArc = value;
                    break;
                }
            }

        //---------------------------------------------------------------------------
        // void SetBooleanDelegate methods
        //---------------------------------------------------------------------------
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            // Only Mirror and Reflect are writable here; other indices are dropped.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Mirror:
                    (instanceData as LinearTemplateRule).Mirror = value;
                    break;

                case PropertyIndex.Reflect:
                    (instanceData as LinearTemplateRule).Reflect = value;
                    break;
                }
            }

        //---------------------------------------------------------------------------
        // bool GetBooleanDelegate methods
        //---------------------------------------------------------------------------
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Mirror:
                    return (instanceData as LinearTemplateRule).Mirror;

                case PropertyIndex.Reflect:
                    return (instanceData as LinearTemplateRule).Reflect;

                default:
                    // Non-Boolean indices read as false.
                    return false;
                }
            }

        //---------------------------------------------------------------------------
        // GetObjectHolder Delegate's
        //---------------------------------------------------------------------------
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            // This class adds no relationship holders, so any relationship gives null here.
            if (instance is LinearTemplateRule)
                {
                switch (relation.RelationshipClass.Name)
                    {}
                }
            return null;
            }

        //---------------------------------------------------------------------------
        // void SetObjectHolder Delegate's
        //---------------------------------------------------------------------------
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            // No holder is stored for any relationship; the call is accepted and ignored.
            if (instance is LinearTemplateRule)
                {
                switch (relation.RelationshipClass.Name)
                    {}
                }
            }

        /// <summary>
        /// Indexes of the ECProperties of the class.
        /// </summary>
        private enum PropertyIndex
            {
            /// <summary>
            /// These numeric values are the propertyData keys given at registration; the get and
            /// set switches depend on them staying matched.
            /// </summary>
            ExteriorArc = 0,
            Mirror = 1,
            Reflect = 2,
            DesignStage = 3,
            }
        }
    }
