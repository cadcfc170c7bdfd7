/*
 * Exposes DTMGeographicCoordinateSystem objects as an EC class with two string properties, the
 * coordinate system name and its WKT text. The class is built on first access of Class, on top of
 * ECEntityBinder.Class. A shared string type routes reads and writes through delegates that switch
 * on the PropertyIndex stored with each property. An is-null delegate lets the EC layer tell an
 * unset string apart from an empty one.
 */
using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDTMGeographicCoordinateSystemBinder
        {
        #region ECDTMGeographicCoordinateSystemBinder EC class and EC strings

        private const string CLASS_DTMGeographicCoordinateSystem = "DTMGeographicCoordinateSystem";
        private const string PROP_GeographicCoordinateSystem_ImageCoordinateSystemName = "ImageCoordinateSystemName";
        private const string PROP_GeographicCoordinateSystem_ImageCoordinateWKT = "ImageCoordinateWKT";
        
        #endregion

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Built once and then cached; DTMGeographicCoordinateSystem.Create is the
                    // factory for new instances.
                    m_class = ModelLightweightClass.Create<DTMGeographicCoordinateSystem>(CLASS_DTMGeographicCoordinateSystem,
                                                                                          ECEntityBinder.Class,
                                                                                          DTMGeographicCoordinateSystem.Create);

                    LightweightStringType stringType =
                        new LightweightStringType(GetStringDelegate, SetStringDelegate);

                    // Both properties share this type, so PropertyNull must handle both indexes.
                    stringType.IsNullDelegate = PropertyNull;

                        LightweightProperty prop;

                    // Add the properties belonging to this class that are lightweight types
                    //string
                    prop = new LightweightProperty(PROP_GeographicCoordinateSystem_ImageCoordinateSystemName, stringType,
                                                   PropertyIndex.ImageCoordinateSystemName);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_GeographicCoordinateSystem_ImageCoordinateWKT, stringType,
                                                   PropertyIndex.ImageCoordinateWKT);
                    m_class.Add(prop);

                    }

                return m_class;
                }
            }

        #region ECGeographicCoordinateSystem delegates for String type
        /// <summary>
        /// Reports a property as null only when its field is null, so an empty string counts as
        /// set. An unknown index falls through to yes, and instanceData must be a
        /// DTMGeographicCoordinateSystem because the cast is not checked.
        /// </summary>
        private static LWIsNullReturnValue PropertyNull(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            DTMGeographicCoordinateSystem coordinateSystem = instanceData as DTMGeographicCoordinateSystem;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ImageCoordinateSystemName:
                    {
                    if (coordinateSystem.ImageCoordinateSystemName != null)
                        {
                        return LWIsNullReturnValue.no;
                        }
                    // Reaching this break means the field is null; control goes on to the yes
                    // return below.
                    break;
                    }
                case PropertyIndex.ImageCoordinateWKT:
                    {
                    if (coordinateSystem.ImageCoordinateWKT != null)
                        {
                        return LWIsNullReturnValue.no;
                        }
                    break;
                    }
                }
            return LWIsNullReturnValue.yes;
            }


        /// <summary>
        /// Returns the field as stored, which may be null; PropertyNull is what tells the EC layer
        /// that such a value is unset.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            DTMGeographicCoordinateSystem coordinateSystem = instanceData as DTMGeographicCoordinateSystem;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.ImageCoordinateSystemName: return coordinateSystem.ImageCoordinateSystemName;
                case PropertyIndex.ImageCoordinateWKT: return coordinateSystem.ImageCoordinateWKT;
                // Reached only for an index outside the enum, since both members have cases.
                default: return "";
                }
            }

        /// <summary>
        /// Stores the value unchanged, including null, which PropertyNull then reports as a null
        /// property. Unknown indexes are ignored.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex,
                                              IECPropertyValue propVal, string value)
            {
            DTMGeographicCoordinateSystem coordinateSystem = instanceData as DTMGeographicCoordinateSystem;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.ImageCoordinateSystemName:
                    coordinateSystem.ImageCoordinateSystemName = value;
                    break;
                case PropertyIndex.ImageCoordinateWKT:
                    coordinateSystem.ImageCoordinateWKT = value;
                    break;
                }
            }
        #endregion

        /// <summary>
        /// Tags for the two string properties; they start at 1 and need only be unique within this
        /// class.
        /// </summary>
        private enum PropertyIndex : int
            {
            ImageCoordinateSystemName = 1,
            ImageCoordinateWKT = 2,
            }
        }
    }
