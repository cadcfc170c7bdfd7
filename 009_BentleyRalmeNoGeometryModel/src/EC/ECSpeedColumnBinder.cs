/*
 * Exposes SpeedColumn objects to the lightweight EC layer, so that a column's name, active flag,
 * speed index and end-column flag can be read and written through property delegates. The Class
 * getter builds the class on first access, deriving it from ECEntityBinder.Class with
 * SpeedColumn.Create as the factory, and caches it in a static field. Each property is registered
 * with a PropertyIndex value as its property data. The typed getter and setter delegates cast that
 * value back and switch on it to reach the matching SpeedColumn member. Indices a delegate does
 * not handle read as a default value, and writes to them are ignored.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Geometry.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECSpeedColumnBinder
        {
        #region Fields

        // The binding
        private static ModelLightweightClass m_class;

        //Class name
        private const string CLASS_SpeedColumn = "SpeedColumn";

        //Property names
        private const string PROP_SpeedIndex = "SpeedColumn_SpeedIndex";
        private const string PROP_ColumnName = "SpeedColumn_Name";
        private const string PROP_IsActive = "SpeedColumn_IsActive";
        /// <summary>
        /// These are the names the Class getter registers the properties under. The property named
        /// SpeedColumn_Name is backed by SpeedColumn.ColumnName, not by a member called Name.
        /// </summary>
        private const string PROP_EndColumn = "SpeedColumn_EndColumn";

        /// <summary>
        /// These values are passed as property data to each LightweightProperty, and the delegates
        /// switch on them. A new property therefore needs a new member here and a case in the
        /// delegate pair for its type. The numeric values (Name = 0 through EndColumn = 3) only
        /// need to be distinct.
        /// </summary>
        enum PropertyIndex
            {
            Name,
            IsActive,
            SpeedIndex,
            EndColumn,
            }

        #endregion

        #region Construction

        /// <summary>
        /// The private constructor stops instances from being created, so all of the binder's state
        /// is the cached static class.
        /// </summary>
        private ECSpeedColumnBinder()
            {
            }

        #endregion

        #region Public

        /// <summary>
        /// Return the class and create it if it doesn't exist.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built only while m_class is still null, so the properties are added
                // once and every later read returns the same cached object.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<SpeedColumn>(CLASS_SpeedColumn, ECEntityBinder.Class, SpeedColumn.Create);

                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    // One boolean type serves both IsActive and EndColumn. The PropertyIndex
                    // passed with each property is what lets the bool delegates tell the two
                    // apart.
                    LightweightBooleanType boolType = new LightweightBooleanType(GetBoolDelegate, SetBoolDelegate);
                    LightweightInt32Type intType = new LightweightInt32Type(GetIntDelegate, SetIntDelegate);

                    m_class.Add(new LightweightProperty(PROP_ColumnName, stringType, PropertyIndex.Name));
                    // The IsActive property is backed by SpeedColumn.CurrentlyActive, as the bool
                    // delegates show.
                    m_class.Add(new LightweightProperty(PROP_IsActive, boolType, PropertyIndex.IsActive));
                    m_class.Add(new LightweightProperty(PROP_SpeedIndex, intType, PropertyIndex.SpeedIndex));
                    m_class.Add(new LightweightProperty(PROP_EndColumn, boolType, PropertyIndex.EndColumn));
                    }

                return m_class;
                }
            }

        #region Delegate Support

        #region StandardType delegates
        #region Int
        /// <summary>
        /// Only SpeedIndex is written here. Any other property index is ignored and leaves the
        /// column unchanged.
        /// </summary>
        private static void SetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
            {
            SpeedColumn onColumn = instanceData as SpeedColumn;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.SpeedIndex:
                    onColumn.SpeedIndex = value;
                    break;

                default:
                    break;
                }
            }

        private static int GetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            SpeedColumn onColumn = instanceData as SpeedColumn;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.SpeedIndex:
                    return onColumn.SpeedIndex;

                default:
                    break;
                }
            // This is reached for any index other than SpeedIndex, so such a property reads as 0.
            return 0;
            }

        #endregion
        #region Bool
        /// <summary>
        /// A boolean write is routed by index: IsActive sets CurrentlyActive and EndColumn sets
        /// EndColumn. Other indices change nothing.
        /// </summary>
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            SpeedColumn onColumn = instanceData as SpeedColumn;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsActive:
                    onColumn.CurrentlyActive = value;
                    break;

                case PropertyIndex.EndColumn:
                    onColumn.EndColumn = value;
                    break;

                default:
                    break;
                }
            }

        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            SpeedColumn onColumn = instanceData as SpeedColumn;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsActive:
                    return onColumn.CurrentlyActive;

                case PropertyIndex.EndColumn:
                    return onColumn.EndColumn;

                default:
                    break;
                }
            // This is the default for indices this getter does not handle; for example, Name
            // passed here would read as false.
            return false;
            }

        #endregion
        #region String

        /// <summary>
        /// Delegate ValueSetter support function for Name property of SpeedColumn object
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <param name="value">value to set.
        /// </param>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            SpeedColumn multiSection = instanceData as SpeedColumn;

            switch ((PropertyIndex)propertyData)
                {
                // Only the Name index is handled, and the value is passed to ColumnName unchanged.
                case PropertyIndex.Name:
                    multiSection.ColumnName = value;
                    break;

                default:
                    break;
                }
            }

        /// <summary>
        /// Delegate ValueGetter support function for retrieving string value for Name property of SpeedColumn object.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <returns>string value.
        /// </returns>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            SpeedColumn multiSection = instanceData as SpeedColumn;

            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Name:
                    return multiSection.ColumnName;

                default:
                    break;
                }
            // Any index other than Name reads as an empty string rather than null.
            return string.Empty;
            }
        #endregion
        #endregion
        #endregion
        #endregion
        }
    }
