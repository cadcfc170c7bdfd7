/*
 * Builds and caches the lightweight class description for the watershed rule, whose parent is
 * ECBaseLinEnt3dRuleBinder.Class and whose instance factory is the rule's Create. It exposes one
 * string property, SurfaceName, through a string type bound to GetSurfaceName and SetSurfaceName.
 */
using ECLinEnt3dByDTMEntityWatershedRule = Bentley.RalmeNo.GeometryModel.LinEnt3dByDTMEntityWatershedRule;
using ModelLightweightClass = Bentley.RalmeNo.Objects.ModelLightweightClass;
using System;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECLinEnt3dByDTMEntityWatershedRuleBinder
    {
        const string CLASS_LinEnt3dByDTMEntityWatershedRule = "LinEnt3dByDTMEntityWatershedRule";
        const string PROP_LinEnt3dByDTMEntityWatershedRule_SurfaceName = "SurfaceName";

        enum PropertyIndex
        {
            SurfaceName,
        }

        /// <summary>
        /// Built on the first read of Class and reused afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ECLinEnt3dByDTMEntityWatershedRule>(
                        CLASS_LinEnt3dByDTMEntityWatershedRule, ECBaseLinEnt3dRuleBinder.Class,
                        ECLinEnt3dByDTMEntityWatershedRule.Create);

                    // The string type routes every read and write of a string property on this
                    // class through the two methods below.
                    var nameType = new Bentley.ECObjects.Lightweight.LightweightStringType(GetSurfaceName, SetSurfaceName);

                    var nameProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dByDTMEntityWatershedRule_SurfaceName, nameType, PropertyIndex.SurfaceName);
                    m_class.Add(nameProperty);
                }

                return m_class;
            }
        }

        /// <summary>
        /// Returns the rule's SurfaceName for the SurfaceName index, and an empty string for any
        /// other index.
        /// </summary>
        private static string GetSurfaceName(object instanceData, object propertyData, int arrayIndex,
            Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.SurfaceName)
            {
                return (instanceData as ECLinEnt3dByDTMEntityWatershedRule).SurfaceName;
            }
            return "";
        }

        /// <summary>
        /// Unlike the getter, this does not check propertyData, so any string write routed here
        /// sets SurfaceName; SurfaceName is the only property registered with this type.
        /// </summary>
        private static void SetSurfaceName(object instanceData, object propertyData, int arrayIndex,
            Bentley.ECObjects.Instance.IECPropertyValue propVal,
            String value)
        {
            (instanceData as ECLinEnt3dByDTMEntityWatershedRule).SurfaceName = value;
        }
    }
}
