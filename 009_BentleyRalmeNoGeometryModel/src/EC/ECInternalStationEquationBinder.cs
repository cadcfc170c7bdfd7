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
    /// Binds InternalStationEquation to the "InternalStationEquation" class, which derives from the
    /// station equation class and adds a length and a three-coordinate PI position.
    /// </summary>
    class ECInternalStationEquationBinder
    {
        #region Declarations
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class name
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string CLASS_InternalStationEquation = "InternalStationEquation";
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class property names
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string PROP_InternalStationEquation_Name = "Name";
        private const string PROP_InternalStationEquation_EquivalentStation = "EquivalentStation";
        private const string PROP_InternalStationEquation_Length = "Length";
        private const string PROP_InternalStationEquation_PIX = "PIX";
        private const string PROP_InternalStationEquation_PIY = "PIY";
        private const string PROP_InternalStationEquation_PIZ = "PIZ";
        private static ModelLightweightClass m_class;

        #endregion

        #region Public members

        /// <summary>
        /// Gets the ECClass for internal stationing equation entity definition
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Taking ECStationEquationBinder.Class as the base forces that class to be
                    // built first.
                    m_class = ModelLightweightClass.Create(CLASS_InternalStationEquation, ECStationEquationBinder.Class, true, InternalStationEquation.Create);

                    // One double type serves all five double properties; the delegates below tell
                    // them apart by name.
                    var lcDouble = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add(new LightweightProperty(PROP_InternalStationEquation_EquivalentStation, lcDouble, null));
                    m_class.Add(new LightweightProperty(PROP_InternalStationEquation_Length, lcDouble, null));
                    m_class.Add(new LightweightProperty(PROP_InternalStationEquation_PIX, lcDouble, null));
                    m_class.Add(new LightweightProperty(PROP_InternalStationEquation_PIY, lcDouble, null));
                    m_class.Add(new LightweightProperty(PROP_InternalStationEquation_PIZ, lcDouble, null));

                    var lcString = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_InternalStationEquation_Name, lcString, null));

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    // This delegate replaces the inherited conversion behaviour for this class.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                }
                return m_class;
            }
        }
        #endregion

        #region Protected Methods
        /// <summary>
        /// Scales the equivalent station, length and PI coordinates by the coordinate scale factor.
        /// </summary>
        /// <param name="instanceData">The instance native data.</param>
        /// <param name="conversionInfo">The conversion information.</param>
        private static Objects.ConversionResult ConvertUnits(Object instanceData, ConvertUnitsInfo conversionInfo)
        {
            var equation = (InternalStationEquation)instanceData;
            equation.EquivalentStation *= conversionInfo.CoordinateScaleFactor;
            equation.Length *= conversionInfo.CoordinateScaleFactor;
            equation.PIPositionX *= conversionInfo.CoordinateScaleFactor;
            equation.PIPositionY *= conversionInfo.CoordinateScaleFactor;
            equation.PIPositionZ *= conversionInfo.CoordinateScaleFactor;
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
            var targetObject = (InternalStationEquation)instanceData;

            switch (propVal.Property.Name)
            {
            case PROP_InternalStationEquation_EquivalentStation:
                return targetObject.EquivalentStation;
            case PROP_InternalStationEquation_Length:
                return targetObject.Length;
            case PROP_InternalStationEquation_PIX:
                // PI coordinates are read from the PIPosition point but written through the
                // separate PIPositionX, PIPositionY and PIPositionZ setters.
                return targetObject.PIPosition.X;
            case PROP_InternalStationEquation_PIY:
                return targetObject.PIPosition.Y;
            case PROP_InternalStationEquation_PIZ:
                return targetObject.PIPosition.Z;
            }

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
            var targetObject = (InternalStationEquation)instanceData;

            switch (propVal.Property.Name)
            {
            case PROP_InternalStationEquation_EquivalentStation:
                targetObject.EquivalentStation = value;
                break;
            case PROP_InternalStationEquation_Length:
                targetObject.Length = value;
                break;
            case PROP_InternalStationEquation_PIX:
                targetObject.PIPositionX = value;
                break;
            case PROP_InternalStationEquation_PIY:
                targetObject.PIPositionY = value;
                break;
            case PROP_InternalStationEquation_PIZ:
                targetObject.PIPositionZ = value;
                break;
            }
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
            var targetObject = (InternalStationEquation)instanceData;

            if (propVal.Property.Name == PROP_InternalStationEquation_Name)
                return targetObject.Name;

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
            var targetObject = (InternalStationEquation)instanceData;

            if (propVal.Property.Name == PROP_InternalStationEquation_Name)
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
            switch (relation.RelationshipClass.Name)
            {
            // The parent holder is reached through the "StationEquation__StationingEntity" name in
            // any direction, unlike the base class, which uses "StationingEntity__StationEquation"
            // walked backward.
            case "StationEquation__StationingEntity":
                    return ((InternalStationEquation)instance).ParentStationEntityHolder;

            case "StationingEquation__StationEquationRule":
                return ((InternalStationEquation)instance).StationEquationRuleHolder;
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
            // Mirrors GetObjectHolder, so a parent holder arriving under the base class's
            // relationship name is not stored by this delegate.
            case "StationEquation__StationingEntity":
                ((InternalStationEquation)instance).ParentStationEntityHolder = holder;
                break;

            case "StationingEquation__StationEquationRule":
                ((InternalStationEquation)instance).StationEquationRuleHolder = holder;
                break;
            }
        }
        #endregion
    } // class ECInternalStationEquationBinder
}
