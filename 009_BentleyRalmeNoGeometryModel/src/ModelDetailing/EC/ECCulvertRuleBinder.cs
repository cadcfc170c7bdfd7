/*
 * Registers the CulvertRule lightweight EC class, parented on ECBaseGeometricRuleBinder's class,
 * with three double properties: Width, Height and Radius. On its first run, the Class getter
 * builds an anonymous getter and setter for each property and wraps them in a
 * LightweightDoubleType. It then adds the property to the class with its PropertyIndex value. That
 * index comes back to the delegates as propertyData, and each delegate touches the CulvertRule
 * only when the index is its own. SchemaFactory.AddDomainClasses adds the cached class to the
 * schema.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry.Path.EC;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.LinearReferencing;
using Bentley.RalmeNo.Geometry.Path;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    [SuppressMessage("Microsoft.Performance", "CA1812", Justification = "Instantiated using reflection dynamically.")]
    internal class ECCulvertRuleBinder
    {
        /// <summary>
        /// Names the three properties carry on the EC class.
        /// </summary>
        private const string PROP_CulvertRule_Width         = "Width";
        private const string PROP_CulvertRule_Height        = "Height";
        private const string PROP_CulvertRule_Radius        = "Radius";

        /// <summary>
        /// Width is 1, Height 2 and Radius 3. Each value is stored on its property and compared in
        /// its own delegates.
        /// </summary>
        private enum PropertyIndex
        {
            Width   = 1,
            Height,
            Radius
        }

        private static ModelLightweightClass m_class;
        private const string CLASS_CurbRule = "CurbRule";
        private const string CLASS_CulvertRule = "CulvertRule";

        #region public class definition

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Members inherited through ECBaseGeometricRuleBinder.Class come with the
                    // parent. This binder only adds the three sizes.
                    m_class = ModelLightweightClass.Create<CulvertRule>(CLASS_CulvertRule, ECBaseGeometricRuleBinder.Class, new System.Func<CulvertRule>(CulvertRule.Create));

                    LightweightDoubleType.ValueDelegate fetchWidthValue = new LightweightDoubleType.ValueDelegate(
                                                                          delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                                                                                {
                                                                                    CulvertRule cRule = instanceData as CulvertRule;

                                                                                    // Reads Width only for index 1, and any other index
                                                                                    // reads 0.0. For example, the Width getter asked
                                                                                    // with index 3 returns 0.0, not the radius.
                                                                                    if ((PropertyIndex)propertyData == PropertyIndex.Width)
                                                                                    {
                                                                                        return cRule.Width;
                                                                                    }

                                                                                    return 0.0;
                                                                                });
                    LightweightDoubleType.SetDelegate setWidthValue = new LightweightDoubleType.SetDelegate(
                                                                      delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
                                                                                {
                                                                                    CulvertRule cRule = instanceData as CulvertRule;

                                                                                    // Writes Width only for index 1. Other indexes leave
                                                                                    // the rule unchanged.
                                                                                    if ((PropertyIndex)propertyData == PropertyIndex.Width)
                                                                                    {
                                                                                        cRule.Width = value;
                                                                                    }
                                                                                });
                    // Combines the Width getter and setter into one double type.
                    LightweightDoubleType widthValue = new LightweightDoubleType(fetchWidthValue, setWidthValue);

                    // Index 1 passed here is what the Width delegates test as propertyData.
                    LightweightProperty widthProp = new LightweightProperty(PROP_CulvertRule_Width, widthValue, PropertyIndex.Width);
                    m_class.Add(widthProp);
                    LightweightDoubleType.ValueDelegate fetchHeightValue = new LightweightDoubleType.ValueDelegate(
                                                                          delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                                                                          {
                                                                              CulvertRule cRule = instanceData as CulvertRule;

                                                                              // Height follows the same pattern with index 2,
                                                                              // reading 0.0 for any other index.
                                                                              if ((PropertyIndex)propertyData == PropertyIndex.Height)
                                                                              {
                                                                                  return cRule.Height;
                                                                              }

                                                                              return 0.0;
                                                                          });
                    LightweightDoubleType.SetDelegate setHeightValue = new LightweightDoubleType.SetDelegate(
                                                                      delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
                                                                      {
                                                                          CulvertRule cRule = instanceData as CulvertRule;

                                                                          // Writes Height only for index 2.
                                                                          if ((PropertyIndex)propertyData == PropertyIndex.Height)
                                                                          {
                                                                              cRule.Height = value;
                                                                          }
                                                                      });
                    LightweightDoubleType heightValue = new LightweightDoubleType(fetchHeightValue, setHeightValue);

                    // Added second, under index 2.
                    LightweightProperty heightProp = new LightweightProperty(PROP_CulvertRule_Height, heightValue, PropertyIndex.Height);
                    m_class.Add(heightProp);
                    LightweightDoubleType.ValueDelegate fetchRadiusValue = new LightweightDoubleType.ValueDelegate(
                                                                          delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                                                                          {
                                                                              CulvertRule cRule = instanceData as CulvertRule;

                                                                              // Radius uses index 3, and other indexes read 0.0.
                                                                              if ((PropertyIndex)propertyData == PropertyIndex.Radius)
                                                                              {
                                                                                  return cRule.Radius;
                                                                              }

                                                                              return 0.0;
                                                                          });
                    LightweightDoubleType.SetDelegate setRadiusValue = new LightweightDoubleType.SetDelegate(
                                                                      delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
                                                                      {
                                                                          CulvertRule cRule = instanceData as CulvertRule;

                                                                          // Writes Radius only for index 3.
                                                                          if ((PropertyIndex)propertyData == PropertyIndex.Radius)
                                                                          {
                                                                              cRule.Radius = value;
                                                                          }
                                                                      });
                    LightweightDoubleType radiusValue = new LightweightDoubleType(fetchRadiusValue, setRadiusValue);

                    // Added last, under index 3. After this the class has all three properties and
                    // stays cached in m_class.
                    LightweightProperty radiusProp = new LightweightProperty(PROP_CulvertRule_Radius, radiusValue, PropertyIndex.Radius);
                    m_class.Add(radiusProp);
                }

                return m_class;
            }
        }
        #endregion public class definition
    }
}
