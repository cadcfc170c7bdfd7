using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
    {
    /// <summary>
    ///   Class to register the ECClass CorridorDrop with the ECSchemaService.
    /// </summary>
    public class ECCorridorDropBinder
        {
        private static ModelLightweightClass m_class;

        /// <summary>
        /// This class name and its property names are the keys stored in the schema.
        /// </summary>
        private const string CLASS_CorridorDrop = "CorridorDrop";
        private const string PROP_CorridorDrop_Interval = "CorridorDrop_Interval";
        private const string PROP_CorridorDrop_Description = "CorridorDrop_Description";

        private ECCorridorDropBinder()
            {
            }

        #region Properties

        /// <summary>
        ///   Gets the ECClass definition for the lightweight ECClass CorridorDrop.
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
        ///        var corridorRule = managedInstance as CorridorMemberDrop;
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
                if (m_class == null)
                    {
                    // Drops get their base properties from ECBaseCorridorElementBinder.Class.
                    m_class = ModelLightweightClass.Create<CorridorDrop>(CLASS_CorridorDrop, ECBaseCorridorElementBinder.Class, CorridorDrop.Create);

                    // Delegates to access ECClass properties
                    LightweightDoubleType intervalType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

                    IECProperty ecPropertyOutut;
                    ecPropertyOutut = new LightweightProperty(PROP_CorridorDrop_Interval, intervalType, PropertyIndex.Interval);
                    m_class.Add(ecPropertyOutut);

                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    // The IsNull delegate lets a null Description be stored as a null value rather
                    // than as a string.
                    stringType.IsNullDelegate = GetDescriptionIsNullDelegate;

                    ecPropertyOutut = new LightweightProperty(PROP_CorridorDrop_Description, stringType, PropertyIndex.Description);
                    m_class.Add(ecPropertyOutut);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    // Only Interval is a length, so it is the only value rescaled when units
                    // change.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Failed tells the caller that this delegate does not handle the given property index.
        /// </summary>
        public static LWIsNullReturnValue GetDescriptionIsNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            if ((PropertyIndex)propertyData == PropertyIndex.Description)
                {
                if ((instanceData as CorridorDrop).Description == null)
                    {
                    return LWIsNullReturnValue.yes;
                    }
                else
                    {
                    return LWIsNullReturnValue.no;
                    }
                }
            else
                {
                return LWIsNullReturnValue.yes;
                }
            }

        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
            {
            var corridorDrop = instanceData as CorridorDrop;

            // Interval is scaled by the coordinate scale factor; for example, 10 with a factor of
            // 0.3048 gives 3.048. A null instance would throw here.
            corridorDrop.Interval *= conversionInfo.CoordinateScaleFactor;

            return ConversionResult.Changed;
            }

        #endregion

        #region Property Access

        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Description:
                    return (instanceData as CorridorDrop).Description;

                default:
                    // Non-Description indices read as null, which the IsNull delegate does not
                    // cover.
                    return null;
                }
            }

        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Description:
                    (instanceData as CorridorDrop).Description = value;
                    break;
                }
            }

        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Interval:
                    return (instanceData as CorridorDrop).Interval;

                default:
                    // Non-Interval indices read as 0.0.
                    return 0.0;
                }
            }

        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Interval:
                    (instanceData as CorridorDrop).Interval = value;
                    break;
                }
            }

        /// <summary>
        /// Indexes of the ECProperties of the class.
        /// </summary>
        private enum PropertyIndex
            {
            Interval = 0,
            Description = 1,
            }

        #endregion

        #region Read/Write Support

        #region GetObjectHolder
        /// <summary>
        ///   Returns the element holder for the provided instance.
        /// </summary>
        /// <param name="instance">
        ///   An instance of the CorridorDrop class.
        /// </param>
        /// <param name="relation">
        ///   The relationship for the required optional
        /// </param>
        /// <returns>
        ///   The <see cref="IObjectHolder" /> instance containing the optional corridor rule
        ///   object. The default is null indicating that the optional object has
        ///   not yet been realised.
        /// </returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder satHolder = null;

            // The drop is the child of its rule, so the parent is found on the Backward side of
            // the relationship whose list is held by ECBaseCorridorRuleBinder.
            if ((relation.RelationshipClass.Name == "BaseCorridorRule__CorridorDrop") &&
                (relation.RelatedDirection == RelatedInstanceDirection.Backward))
                {
                // A direct cast: an instance that is not a CorridorDrop throws
                // InvalidCastException instead of giving null.
                var corridorDrop = (CorridorDrop)instance;
                return corridorDrop.CorridorRuleHolder;
                }
            return satHolder;
            }
        #endregion

        #region SetObjectHolder
        /// <summary>
        ///   Sets the element holder for the provided instance.
        /// </summary>
        /// <param name="instance">
        ///   An instance of the CorridorDrop class.
        /// </param>
        /// <param name="relation">
        ///   The relationship for the realised optional
        /// </param>
        /// <param name="holder">
        ///   The <see cref="IObjectHolder" /> instance containing the corridor rule
        ///   object to be added.
        /// </param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if ((relation.RelationshipClass.Name == "BaseCorridorRule__CorridorDrop") &&
                (relation.RelatedDirection == RelatedInstanceDirection.Backward))
                {
                // The same direct cast as on the get side; the direction check matches it.
                var corridorDrop = (CorridorDrop)instance;
                corridorDrop.CorridorRuleHolder = holder;
                }
            }
        #endregion

        #endregion
        }
    }
