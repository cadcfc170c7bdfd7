/*
 * Exposes DTMEntityImportSource objects as an EC class so their import settings and related
 * objects can be read and written by property name. The class is built lazily on first access of
 * Class, on top of ECDTMEntitySourceBinder.Class. Each property is registered with a PropertyIndex
 * value. The string, bool and int delegates receive that value back as propertyData and switch on
 * it to pick the field. The object holder handlers link two relationship classes, matched by name,
 * to holder fields on the instance.
 */
using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDTMEntityImportSourceBinder
        {
        #region ECDTMEntityImportSourceBinder EC class and EC properties(hard coded strings)
        /// <summary>
        /// EC class name given to ModelLightweightClass.Create; the PROP_ strings below are the EC
        /// property names, each paired with a PropertyIndex value in the Class getter.
        /// </summary>
        private const string CLASS_DTMEntityImportSource = "DTMEntityImportSource";

        private const string PROP_ImportSource_Filename = "Filename";
        private const string PROP_ImportSource_IsTextImport = "IsTextImport";
        private const string PROP_ImportSource_ProviderData = "ProviderData";
        private const string PROP_ImportSource_SurfaceName = "SurfaceName";
        private const string PROP_ImportSource_PWGuid = "PWGuid";
        private const string PROP_ImportSource_ImportOption = "ImportOption";
        private const string PROP_ImportSource_IncludeSpotFeatures = "IncludeSpotFeatures";
        private const string PROP_ImportSource_IsPointCloudImport = "IsPointCloudImport";

        #endregion

        /// <summary>
        /// Cached class definition: it stays null until the first Class get and is reused after
        /// that.
        /// </summary>
        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // The build runs only while m_class is null, so later gets return the same object
                // and the properties are added once.
                if (null == m_class)
                    {
                    // Evaluating ECDTMEntitySourceBinder.Class here builds that class first if
                    // needed. DTMEntityImportSource.Create is passed along with it as the factory
                    // for this type.
                    m_class = ModelLightweightClass.Create<DTMEntityImportSource>(CLASS_DTMEntityImportSource,
                                                                                   ECDTMEntitySourceBinder.Class,
                                                                                   DTMEntityImportSource.Create);

                    // Registers the two holder handlers defined below, which route the
                    // coordinate-system and import-filter relationships to fields on the instance.
                    m_class.SetObjectHolderDelegates(SetObjectHolderHandler, GetObjectHolderHandler);
                    // Three shared value types: every string property uses stringType, every bool
                    // uses boolType and ImportOption uses intType. A delegate tells the properties
                    // apart only by the PropertyIndex each property carries.
                    LightweightStringType stringType =
                        new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    LightweightBooleanType boolType =
                        new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    LightweightInt32Type intType =
                        new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);

                    LightweightProperty prop;

                    // The third argument becomes the propertyData the delegates cast back to
                    // PropertyIndex. A new property needs an enum member, a registration here and
                    // a case in the matching get and set delegates.
                    prop = new LightweightProperty(PROP_ImportSource_Filename, stringType,
                                                   PropertyIndex.Filename);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_ImportSource_IsTextImport, boolType,
                                                   PropertyIndex.IsTextImport);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_ImportSource_ProviderData, stringType,
                                                   PropertyIndex.ProviderData);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_ImportSource_SurfaceName, stringType,
                                                   PropertyIndex.SurfaceName);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_ImportSource_PWGuid, stringType,
                                                   PropertyIndex.PWGuid);
                    m_class.Add(prop);
                    // ImportOption is exposed as an Int32; the int delegates convert it to and
                    // from DTMImportOption.
                    prop = new LightweightProperty(PROP_ImportSource_ImportOption, intType, PropertyIndex.ImportOption);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_ImportSource_IsPointCloudImport, boolType,
                                                   PropertyIndex.IsPointCloudImport);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_ImportSource_IncludeSpotFeatures, boolType,
                                                   PropertyIndex.IncludeSpotFeatures);
                    m_class.Add(prop);
                    }

                return m_class;
                }
            }

        #region ECDTMEntitySource delegates for String, boolean and int types

        /// <summary>
        /// Reads a string property. It expects instanceData to be a DTMEntityImportSource, because
        /// the cast result is used without a null check. PWGuid is turned into text here, so it can
        /// be read and written as a string like the other three.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex,
                                                IECPropertyValue propVal)
            {
            DTMEntityImportSource file = instanceData as DTMEntityImportSource;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.Filename: return file.Filename;
                case PropertyIndex.ProviderData: return file.ProviderData;
                case PropertyIndex.SurfaceName: return file.SurfaceName;
                // Guid.ToString() gives the hyphenated 32-digit form, which the Guid(string)
                // constructor in SetStringDelegate parses back.
                case PropertyIndex.PWGuid: return file.PWGuid.ToString();
                // Any index not handled as a string, such as a bool or int property, reads as an
                // empty string.
                default: return "";
                }
            }

        /// <summary>
        /// Writes a string property onto the instance. Indexes without a case are ignored silently.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex,
                                              IECPropertyValue propVal, string value)
            {
            DTMEntityImportSource file = instanceData as DTMEntityImportSource;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.Filename:
                    file.Filename = value;
                    break;

                case PropertyIndex.ProviderData:
                    file.ProviderData = value;
                    break;

                case PropertyIndex.SurfaceName:
                    file.SurfaceName = value;
                    break;
                case PropertyIndex.PWGuid:
                    // Guid(string) throws FormatException for text that is not a GUID and
                    // ArgumentNullException for null, so a bad PWGuid value fails the set instead
                    // of being stored.
                    file.PWGuid = new Guid(value);
                    break;
                }
            }

        /// <summary>
        /// Reads one of the three bool properties. Any other index falls through to false.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex,
                                               IECPropertyValue propVal)
            {
            DTMEntityImportSource file = instanceData as DTMEntityImportSource;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.IsTextImport:
                    return file.IsTextImport;
                case PropertyIndex.IsPointCloudImport:
                    return file.IsPointCloudImport;
                case PropertyIndex.IncludeSpotFeatures:
                    return file.IncludeSpotFeatures;
                }
            return false;
            }

        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex,
                                               IECPropertyValue propVal, bool value)
            {
            DTMEntityImportSource file = instanceData as DTMEntityImportSource;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.IsTextImport:
                    file.IsTextImport = value;
                    break;
                case PropertyIndex.IsPointCloudImport:
                    file.IsPointCloudImport = value;
                    break;
                case PropertyIndex.IncludeSpotFeatures:
                    file.IncludeSpotFeatures = value;
                    break;
                }
            }

        /// <summary>
        /// ImportOption is the only int property, and every other index reads as 0.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex,
                                            IECPropertyValue propVal)
            {
            DTMEntityImportSource file = instanceData as DTMEntityImportSource;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.ImportOption:
                    // Convert.ToInt32 yields the numeric value of the option, which is what
                    // SetInt32Delegate casts back.
                    return Convert.ToInt32(file.ImportOption);
                }
            return 0;
            }

        /// <summary>
        /// Writes ImportOption from its numeric value. Other indexes are ignored.
        /// </summary>
        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex,
                                             IECPropertyValue propVal, int value)
            {
            DTMEntityImportSource file = instanceData as DTMEntityImportSource;

            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.ImportOption:
                    // The cast from int to DTMImportOption does not check the value, so an int
                    // with no matching option is stored as it is.
                    file.ImportOption = (DTMImportOption) value;
                    break;
                }
            }

        #endregion

        #region DTMEntityImportSource Model code

        #region Object Holder related
     
        /// <summary>
        /// Stores the holder EC supplies for a relationship. Only the two relationship class names
        /// below are handled; any other name, or an instance that is not a DTMEntityImportSource,
        /// leaves the object unchanged.
        /// </summary>
        private static void SetObjectHolderHandler(object instance, DirectedRelationship relation,
                                            IObjectHolder objectHolder)
            {
            DTMEntityImportSource importSource = instance as DTMEntityImportSource;
           
            // The name must match the one in GetObjectHolderHandler exactly, or a holder that was
            // set could not be read back.
            if ((relation.RelationshipClass.Name == "DTMEntityImportSource__DTMGeographicCoordinateSystem"))
                {
                if (importSource != null)
                    importSource.DTMGeographicCoordinateSystemHolder = objectHolder;
                }
            else if ((relation.RelationshipClass.Name == "DTMEntityImportSource__DTMImportFilter"))
                {
                if (importSource != null) importSource.DTMFilterHolder = objectHolder;
                }
           }

         /// <summary>
         /// Returns the holder kept by SetObjectHolderHandler for the same relationship name. It
         /// returns null when the name is unknown or the instance is of another type.
         /// </summary>
         private static IObjectHolder GetObjectHolderHandler(object instance, DirectedRelationship relation)
             {

             DTMEntityImportSource importSource = instance as DTMEntityImportSource;

             if ((relation.RelationshipClass.Name == "DTMEntityImportSource__DTMGeographicCoordinateSystem"))
                 {
                 if (importSource != null)
                     return importSource.DTMGeographicCoordinateSystemHolder;
                 
                 }
             else if ((relation.RelationshipClass.Name == "DTMEntityImportSource__DTMImportFilter"))
                 {
                 if (importSource != null)
                     return importSource.DTMFilterHolder;
                 }
             // Reached for unknown relationships and for instances that are not import sources.
             return null;
             }
        #endregion Object Holder related

        #endregion DTMEntityImportSource Model code

        /// <summary>
        /// Tags sent as propertyData with each registered property. The values only have to be
        /// distinct within this class; they start at 1 here.
        /// </summary>
        private enum PropertyIndex : int
            {
            Filename = 1,
            IsTextImport = 2,
            ProviderData = 3,
            SurfaceName = 4,
            PWGuid = 5,
            ImportOption = 6,
            IsPointCloudImport = 7,
            IncludeSpotFeatures = 8,
            }
        }
    }
