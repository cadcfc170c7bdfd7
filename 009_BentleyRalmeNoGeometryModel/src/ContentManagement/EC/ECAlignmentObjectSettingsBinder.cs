/*
 * Defines a lightweight EC class named "AlignmentObjectSettings" under the linear application
 * object settings class, with one string property bound to the CorridorTemplateName of an
 * AlignmentObjectSettings instance. The Class getter builds the class on first access, registers
 * the property with the two string delegates and caches it in a static field. The PropertyIndex
 * given at registration comes back to each delegate as its property data, and the delegate
 * switches on it to pick the field it reads or writes. Any other instance type reads as an empty
 * string and is left unchanged on write.
 */
using System;
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    public class ECAlignmentObjectSettingsBinder
    {
        /// <summary>
        /// Null until Class is first read; every later read returns this same object.
        /// </summary>
        private static ModelLightweightClass s_class;
        private const string CLASS_AlignmentObjectSettings = "AlignmentObjectSettings";

        /// <summary>
        /// Each value tags one registered property; both delegates cast the property data back to
        /// int and compare it against these values.
        /// </summary>
        private enum PropertyIndex
        {
            CorridorTemplate
        }

        private const string PROP_AlignmentObjectSettingsCorridorTemplate = "AlignmentObjectSettingsCorridorTemplate";
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // Reading the parent's Class here builds the parent class first if it does not
                    // exist yet.
                    s_class = ModelLightweightClass.Create (CLASS_AlignmentObjectSettings, ECLinearApplicationObjectSettingsBinder.Class, AlignmentObjectSettings.Create);

                    var stringType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
                    s_class.Add (new LightweightProperty (PROP_AlignmentObjectSettingsCorridorTemplate, stringType, PropertyIndex.CorridorTemplate));
                }
                return s_class;
            }
        }

        /// <summary>
        /// Returns string.Empty rather than null when the instance is not an
        /// AlignmentObjectSettings or the index matches no case.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            var alignObjSettings = instanceData as AlignmentObjectSettings;
            if (alignObjSettings != null)
            {
                switch ((int)propertyData)
                {
                    case (int)PropertyIndex.CorridorTemplate:
                        return alignObjSettings.CorridorTemplateName;
                    default:
                        break;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// arrayIndex and propVal are not used, because the single property is a scalar string.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, string value)
        {
            var alignObjSettings = instanceData as AlignmentObjectSettings;
            if (alignObjSettings != null)
            {
                switch ((int)propertyData)
                {
                    case (int)PropertyIndex.CorridorTemplate:
                        alignObjSettings.CorridorTemplateName = value;
                        break;
                    default:
                        break;
                }
            }
        }

    }
}
