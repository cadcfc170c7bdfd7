/*
 * Registers the ConicSlopeRule lightweight EC class, parented on ECBaseGeometricRuleBinder's
 * class, with two boolean properties, IsLatestSummitTangent and IsLatestSagTangent. Each property
 * gets its own anonymous get and set delegates, built inline in the Class getter. These delegates
 * cast the instance to ConicSlopeRule and read or write the matching member. The PropertyIndex
 * value passed when each property is created comes back to the delegates as propertyData, and each
 * delegate acts only on its own index. SchemaFactory makes this class the target of the
 * REL_ConicSlopeEntity__CreatingRuleEntity relationship.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.GeometryModel.EC;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.LinearGeometry.Regression.EC;

using Bentley.RalmeNo.Objects;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{    
    public class ECConicSlopeRuleBinder
    {
        /// <summary>
        /// Property names as exposed on the EC class. The delegates map them to the ConicSlopeRule
        /// members of the same name.
        /// </summary>
        private const string PROP_IsLatestSummitTangent = "IsLatestSummitTangent";
        private const string PROP_IsLatestSagTangent = "IsLatestSagTangent";

        private enum PropertyIndex
        {
            /// <summary>
            /// Starts at 1, so IsLatestSagTangent is 2. Each value identifies one property to the
            /// delegates.
            /// </summary>
            IsLatestSummitTangent = 1,
            IsLatestSagTangent
        }

        private static ModelLightweightClass m_class;
        private const string CLASS_ConicSlopeRule = "ConicSlopeRule";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Everything below runs only on the first access. Afterwards the cached class,
                    // already holding both properties, is returned.
                    m_class = ModelLightweightClass.Create<ConicSlopeRule>(CLASS_ConicSlopeRule, ECBaseGeometricRuleBinder.Class, new System.Func<ConicSlopeRule>(ConicSlopeRule.Create));

                    LightweightBooleanType.ValueDelegate fetchLstSumTanfromrDelegate = new LightweightBooleanType.ValueDelegate(
                                                                                                    delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                                                                                                    {
                                                                                                        ConicSlopeRule csObject = instanceData as ConicSlopeRule;
                                                                                                        // A delegate handed any other index reads false. The
                                                                                                        // summit getter asked about index 2 therefore gives
                                                                                                        // false rather than the sag value.
                                                                                                        if ((PropertyIndex)propertyData == PropertyIndex.IsLatestSummitTangent)
                                                                                                        {
                                                                                                            return csObject.IsLatestSummitTangent;
                                                                                                        }
                                                                                                        return false;
                                                                                                    });

                    LightweightBooleanType.SetDelegate setLstSumTanDelegate = new LightweightBooleanType.SetDelegate(
                                                                    delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
                                                                    {
                                                                        ConicSlopeRule csObject = instanceData as ConicSlopeRule;
                                                                        // Writes only for the summit index. A call with
                                                                        // another index changes nothing.
                                                                        if ((PropertyIndex)propertyData == PropertyIndex.IsLatestSummitTangent)
                                                                        {
                                                                            csObject.IsLatestSummitTangent = value;
                                                                        }
                                                                    });
                    // Pairs the summit getter and setter into one boolean type for the property.
                    LightweightBooleanType lstSumTanDelegate = new LightweightBooleanType(fetchLstSumTanfromrDelegate, setLstSumTanDelegate);

                    // The index given here is what propertyData holds when the summit delegates
                    // above are called.
                    LightweightProperty lstSumTanProp = new LightweightProperty(PROP_IsLatestSummitTangent, lstSumTanDelegate, PropertyIndex.IsLatestSummitTangent);
                    m_class.Add(lstSumTanProp);

                    LightweightBooleanType.ValueDelegate fetchLstSagTanfromrDelegate = new LightweightBooleanType.ValueDelegate(
                                                                                                    delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                                                                                                    {
                                                                                                        ConicSlopeRule csObject = instanceData as ConicSlopeRule;
                                                                                                        // Same pattern for the sag tangent: index 2 reads
                                                                                                        // IsLatestSagTangent, and any other index reads
                                                                                                        // false.
                                                                                                        if ((PropertyIndex)propertyData == PropertyIndex.IsLatestSagTangent)
                                                                                                        {
                                                                                                            return csObject.IsLatestSagTangent;
                                                                                                        }
                                                                                                        return false;
                                                                                                    });

                    LightweightBooleanType.SetDelegate setLstSagTanDelegate = new LightweightBooleanType.SetDelegate(
                                                                    delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
                                                                    {
                                                                        ConicSlopeRule csObject = instanceData as ConicSlopeRule;
                                                                        // Writes IsLatestSagTangent only when called with
                                                                        // the sag index.
                                                                        if ((PropertyIndex)propertyData == PropertyIndex.IsLatestSagTangent)
                                                                        {
                                                                            csObject.IsLatestSagTangent = value;
                                                                        }
                                                                    });
                    LightweightBooleanType lstSagTanDelegate = new LightweightBooleanType(fetchLstSagTanfromrDelegate, setLstSagTanDelegate);

                    // Added second, after the summit property, under index 2.
                    LightweightProperty lstSagTanProp = new LightweightProperty(PROP_IsLatestSagTangent, lstSagTanDelegate, PropertyIndex.IsLatestSagTangent);
                    m_class.Add(lstSagTanProp);
                }

                return m_class;
            }
        }

    }
}
