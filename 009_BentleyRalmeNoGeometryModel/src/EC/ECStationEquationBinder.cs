using System;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds StationEquation to the "StationEquation" schema class with a name, an equivalent
    /// station, a parent stationing entity and a rule link.
    /// </summary>
    class ECStationEquationBinder
    {
        #region Declarations
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class name
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string CLASS_StationEquation = "StationEquation";
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class property names
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string PROP_StationEquation_Name = "Name";
        private const string PROP_StationEquation_EquivalentStation = "EquivalentStation";
        private static ModelLightweightClass m_class;

        #endregion

        #region Public members

        /// <summary>
        /// Gets the ECClass for stationing equation entity definition
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // The extra true flag is also passed for the internal equation class, which
                    // derives from this one.
                    m_class = ModelLightweightClass.Create(CLASS_StationEquation, ECClassBinder<ECEntityBinder>.Class, true, StationEquation.Create);

                    var lcDouble = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add(new LightweightProperty(PROP_StationEquation_EquivalentStation, lcDouble, null));

                    var lcString = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_StationEquation_Name, lcString, null));

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    // Only EquivalentStation is rescaled on a unit change; Name has no units.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                }
                return m_class;
            }
        }
        #endregion

        #region Protected Methods
        /// <summary>
        /// Scales the equivalent station by the coordinate scale factor.
        /// </summary>
        /// <param name="instanceData">The instance native data.</param>
        /// <param name="conversionInfo">The conversion information.</param>
        private static Objects.ConversionResult ConvertUnits(Object instanceData, ConvertUnitsInfo conversionInfo)
        {
            ((StationEquation)instanceData).EquivalentStation *= conversionInfo.CoordinateScaleFactor;
            return Objects.ConversionResult.Changed;
        }
        #endregion

        #region Lightweight value delegates

        /// <summary>
        /// Gets the  double delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the property array.</param>
        /// <param name="propVal">The property value.</param>
        private static double GetDoubleDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            var targetObject = (StationEquation)instanceData;

            if (propVal.Property.Name == PROP_StationEquation_EquivalentStation)
                return targetObject.EquivalentStation;

            // A double property other than EquivalentStation reads as 0.
            return 0;
        }

        /// <summary>
        /// Sets the delegate double value.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the property array.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">The value.</param>
        private static void SetDoubleDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            var targetObject = (StationEquation)instanceData;

            if (propVal.Property.Name == PROP_StationEquation_EquivalentStation)
                targetObject.EquivalentStation = value;
        }

        /// <summary>
        /// Gets the string delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the property array.</param>
        /// <param name="propVal">The property value.</param>
        private static string GetStringDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            var targetObject = (StationEquation)instanceData;

            if (propVal.Property.Name == PROP_StationEquation_Name)
                return targetObject.Name;

            // A string property other than Name reads as an empty string rather than null.
            return "";
        }

        /// <summary>
        /// Sets the string delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">Index of the property array.</param>
        /// <param name="propVal">The property value.</param>
        /// <param name="value">To set value.</param>
        private static void SetStringDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            var targetObject = (StationEquation)instanceData;

            if (propVal.Property.Name == PROP_StationEquation_Name)
                targetObject.Name = value;
        }

        #endregion

        #region Relationship

        /// <summary>
        /// The get Object Holder delegate of this entity.
        /// </summary>
        /// <param name="instance">The instance on which the relationship is based.</param>
        /// <param name="relation">The way to get the relationship.</param>
        /// <returns>The holder associated with the relationship or null.</returns>
        private static Objects.IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
        {
            // The parent link is answered only in the backward direction, matching the forward
            // list exposed by the stationing entity.
            switch (relation.RelationshipClass.Name)
            {
            case "StationingEntity__StationEquation":
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    return ((StationEquation)instance).ParentStationEntityHolder;
                break;

            // The rule link is answered whatever the direction.
            case "StationingEquation__StationEquationRule":
                return ((StationEquation)instance).StationEquationRuleHolder;
            }
            Objects.IObjectHolder holder = null;
            return holder;
        }

        /// <summary>
        /// Set Object Holder delegate.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relationship with its direction.</param>
        /// <param name="holder">The holder.</param>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, Objects.IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
            case "StationingEntity__StationEquation":
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    ((StationEquation)instance).ParentStationEntityHolder = holder;
                break;

            case "StationingEquation__StationEquationRule":
                ((StationEquation)instance).StationEquationRuleHolder = holder;
                break;
            }
        }
        #endregion
    } // class ECStationEquationBinder
}
