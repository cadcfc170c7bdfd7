/*
 * Exposes ParametricConstraint objects to the EC lightweight property system by building a
 * ModelLightweightClass once, on top of the base corridor element class, and wiring typed getter
 * and setter delegates into it. When the framework reads or writes a property, it calls the
 * delegate for that property's type. The delegate casts the instance data to ParametricConstraint
 * and picks the field by property name (Label, Type) or by the PropertyIndex tag stored with the
 * property (Enabled, StartValue, StopValue). A unit-conversion delegate rescales distance values,
 * and the object-holder delegates link the constraint to its parent corridor rule. Class must be
 * read first, since that is what registers every delegate.
 */
using System;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;

using Bentley.DgnPlatformNET;
using Bentley.TerrainModelNET;

using Bentley.Exceptions;
using Bentley.RalmeNo;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    public class ECParametricConstraintBinder
    {
        /// <summary>
        /// The ECSchema class
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Tags handed to each LightweightProperty as its property data and read back by the
        /// Boolean and double delegates to choose a field; Label and Type are matched by property
        /// name instead.
        /// </summary>
        enum PropertyIndex
        {
            Label,
            Type,
            Enabled,
            StartValue,
            StopValue,
            Surface,
        }

        /// <summary>
        /// Private constructor: the binder is used only through its static members.
        /// </summary>
        private ECParametricConstraintBinder()
        {
        }

        /// <summary>
        /// The lightweight class describing parametric constraints, created on first use.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Built only once; reading ECBaseCorridorElementBinder.Class here builds that base
                // class first if it does not exist yet.
                if (m_class == null)
                {
                    // ParametricConstraint.Create is passed as the factory for new instances of
                    // this class.
                    m_class = ModelLightweightClass.Create(CLASS_ParametricConstraint, ECBaseCorridorElementBinder.Class, ParametricConstraint.Create);

                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_ParametricConstraint_Label, stringType, PropertyIndex.Label));

                    LightweightInt32Type intType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                    m_class.Add(new LightweightProperty(PROP_ParametricConstraint_Type, intType, PropertyIndex.Type));

                    LightweightBooleanType.ValueDelegate getBoolDel = new LightweightBooleanType.ValueDelegate(GetBooleanDelegate);
                    LightweightBooleanType.SetDelegate setBoolDel = new LightweightBooleanType.SetDelegate(SetBooleanDelegate);
                    LightweightBooleanType boolType = new LightweightBooleanType(getBoolDel, setBoolDel);
                    m_class.Add(new LightweightProperty(PROP_ParametricConstraint_Enabled, boolType, PropertyIndex.Enabled));

                    // One double type and one delegate pair serve both StartValue and StopValue;
                    // the tag passed with each property lets GetDoubleDelegate and
                    // SetDoubleDelegate tell them apart.
                    LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add(new LightweightProperty(PROP_ParametricConstraint_StartValue, doubleType, PropertyIndex.StartValue));
                    m_class.Add(new LightweightProperty(PROP_ParametricConstraint_StopValue, doubleType, PropertyIndex.StopValue));

                    // Registered after all properties: how the parent corridor rule holder is
                    // stored and fetched, and how values are rescaled on a unit change.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                 
                }

                return m_class;

            }
        }

        /// <summary>
        /// Multiplies StartValue and StopValue by the coordinate scale factor only when Type is
        /// PCDistance. For example, a factor of 1000 turns a StartValue of 2.5 into 2500. Other
        /// types keep their values, yet Changed is returned for every call.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
        {
            if(((ParametricConstraint)instanceData).Type == ParametricConstraint.ParametricConstraintType.PCDistance)
            {
                (instanceData as ParametricConstraint).StartValue *= conversionInfo.CoordinateScaleFactor;
                (instanceData as ParametricConstraint).StopValue *= conversionInfo.CoordinateScaleFactor;
            }
            return ConversionResult.Changed;
        }


        /// <summary>
        /// Returns Label when the requested property's name is the label property name; any other
        /// property reads as an empty string.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            ParametricConstraint instance = (ParametricConstraint)instanceData;
            if (propVal.Property.Name == PROP_ParametricConstraint_Label)
            {
                return instance.Label;
            }
            return "";
        }

        /// <summary>
        /// Only the label property is written; other names are ignored without error.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            ParametricConstraint instance = (ParametricConstraint)instanceData;
            if (propVal.Property.Name == PROP_ParametricConstraint_Label)
            {
                instance.Label = value;
            }
        }

        /// <summary>
        /// Reads Type as its underlying integer for the type property; any other property reads as
        /// 0.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            if (propVal.Property.Name == PROP_ParametricConstraint_Type)
            {
                return (int)((ParametricConstraint)instanceData).Type;
            }
            return 0;

        }

        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            if (propVal.Property.Name == PROP_ParametricConstraint_Type)
            {
                ((ParametricConstraint)instanceData).Type = (ParametricConstraint.ParametricConstraintType)value;
            }
        }

        /// <summary>
        /// Enabled is the only Boolean property, picked by its PropertyIndex tag; other tags leave
        /// the instance unchanged.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.Enabled)
            {
                ((ParametricConstraint)instanceData).Enabled = value;
            }
        }

        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.Enabled)
            {
                return ((ParametricConstraint)instanceData).Enabled;
            }
            return false;
        }

        /// <summary>
        /// Picks StartValue or StopValue by tag; any other tag reads as 0.0.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.StartValue:
                    return ((ParametricConstraint)instanceData).StartValue;
                case PropertyIndex.StopValue:
                    return ((ParametricConstraint)instanceData).StopValue;
                default:
                    return 0.0;
            }
        }

        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.StartValue:
                    ((ParametricConstraint)instanceData).StartValue = value;
                    break;
                case PropertyIndex.StopValue:
                    ((ParametricConstraint)instanceData).StopValue = value;
                    break;
            }
        }

        /// <summary>
        /// Returns the constraint's CorridorRuleHolder only for the
        /// BaseCorridorRule__ParametricConstraint relationship in the Backward direction, which is
        /// the child side. Every other relationship or direction gives null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objHolder = null;
            if (relation.RelationshipClass.Name == "BaseCorridorRule__ParametricConstraint")
            {
                // child side
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    return ((ParametricConstraint)instance).CorridorRuleHolder;
                }
            }
            return objHolder;
        }

        /// <summary>
        /// Stores the holder in CorridorRuleHolder under the same relationship and direction test
        /// as GetObjectHolder, and ignores all other cases.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "BaseCorridorRule__ParametricConstraint")
            {
                // child side
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    ((ParametricConstraint)instance).CorridorRuleHolder = holder;
                }
            }
        }

        #region Private Constants
        /// <summary>
        /// Names of the EC class and its properties. The string and integer delegates compare
        /// property names against these, so renaming one changes what they match.
        /// </summary>
        private const string CLASS_ParametricConstraint = "ParametricConstraint";
        private const string PROP_ParametricConstraint_Label = "ParametricConstraint_Label";
        private const string PROP_ParametricConstraint_Type = "ParametricConstraint_Type";
        private const string PROP_ParametricConstraint_Enabled = "ParametricConstraint_Enabled";
        private const string PROP_ParametricConstraint_StartValue = "ParametricConstraint_StartValue";
        private const string PROP_ParametricConstraint_StopValue = "ParametricConstraint_StopValue";
        #endregion
    }
}
