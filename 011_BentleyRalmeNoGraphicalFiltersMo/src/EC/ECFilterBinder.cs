/*
 * Describes Filter objects to the lightweight EC layer as an abstract class with twenty-three
 * properties, each tagged with a PropertyIndex value, and routes every property read or write to a
 * few shared static delegates. Those delegates switch on the tag to reach the matching Filter
 * member. Booleans map straight through, and the name reads directly but renames on write. Each
 * filter list appears as an EC array whose elements are read by index, appended when absent,
 * counted, removed by position and cleared. The class is built on the first Class access and
 * cached in a static field.
 */
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
    {
    using System;

    public class ECFilterBinder
        {
        /// <summary>
        /// Cached class description. It is null until the first Class access fills it, and every
        /// later caller then gets the same instance.
        /// </summary>
        private static ModelLightweightClass      m_class;

        /// <summary>
        /// These are the property names the EC layer sees. Each one is paired with one
        /// PropertyIndex tag in the Class getter, so renaming a constant changes only the outward
        /// name, not which Filter member is reached.
        /// </summary>
        private const string                PROP_Filter_Name = "FilterName";
        private const string                PROP_Filter_ApplyColors = "ApplyColors";
        private const string                PROP_Filter_ApplyLevels = "ApplyLevels";
        private const string                PROP_Filter_ApplyLineWeights = "ApplyLineWeights";
        private const string                PROP_Filter_ApplyLineStyles = "ApplyLineStyles";
        private const string                PROP_Filter_ApplyTypes = "ApplyTypes";
        private const string                PROP_Filter_ApplyCellNames = "ApplyCellNames";
        private const string                PROP_Filter_ApplyFeatureDefinitions = "ApplyFeatureDefinitions";
        private const string                PROP_Filter_ApplyTransparency = "ApplyTransparency";
        private const string                PROP_Filter_ApplyTemplates = "ApplyTemplates";
        private const string                PROP_Filter_ApplyElevationExclusions = "ApplyElevationExclusions";
        private const string                PROP_Filter_ColorsFilter = "ColorsFilter";
        private const string                PROP_Filter_LevelsFilter = "LevelsFilter";
        private const string                PROP_Filter_LineWeightsFilter = "LineWeightsFilter";
        private const string                PROP_Filter_LineStylesFilter = "LineStylesFilter";
        private const string                PROP_Filter_TypesFilter = "TypesFilter";
        private const string                PROP_Filter_CellNamesFilter = "CellNamesFilter";
        private const string                PROP_Filter_FeatureDefinitionFilter = "FeatureDefinitionFilter";
        private const string                PROP_Filter_TransparencyFilter = "TransparencyFilter";
        private const string                PROP_Filter_TemplateFilter = "TemplateFilter";
        private const string                PROP_Filter_ElevationsFilter = "ElevationsFilter";
        private const string                PROP_Filter_CanBeRenamed = "CanBeRenamed";
        private const string                PROP_Filter_PersistFlag = "PersistFlag";

        public  static ModelLightweightClass    Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Registers an abstract class over Filter objects under the name Filter. It is
                    // tied to the class that ECClassBinder supplies for the named-entity embedded
                    // binder.
                    m_class = ModelLightweightClass.CreateAbstract<Filter>(
                                "Filter", ECClassBinder<Model.EC.ECNamedEntityEmbeddedBinder>.Class);
                    // One delegate pair per primitive type serves every property of that type. The
                    // PropertyIndex passed as the third argument of each LightweightProperty comes
                    // back as propertyData, which is how a shared delegate tells ApplyColors from
                    // PersistFlag.
                    var stringType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
                    var boolType   = new LightweightBooleanType(GetBoolDelegate,   SetBoolDelegate);
                    var intType    = new LightweightInt32Type  (GetInt32Delegate,  SetInt32Delegate );

                    var countDelegate = new LightweightArrayType.CountDelegate(GetCountDelegate);
                    // Both array types reuse the element type's get and set delegates for single
                    // items, passing arrayIndex. They also share the count, fixed-size, remove and
                    // clear delegates, which again switch on PropertyIndex.
                    var stringArrayType = new CivilLightweightArrayType(stringType, countDelegate, IsFixedSizeDelegate, RemoveAt, ClearArray);
                    var intArrayType = new CivilLightweightArrayType(intType, countDelegate, IsFixedSizeDelegate, RemoveAt, ClearArray);

                    // FilterName reads the filter's name; a write asks the filter's owner to
                    // rename it (Filter.RenameFilter).
                    m_class.Add(new LightweightProperty(PROP_Filter_Name,                   stringType,      PropertyIndex.FilterName));

                    // Plain boolean switches, served by GetBoolDelegate and SetBoolDelegate.
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyCellNames,         boolType,        PropertyIndex.ApplyCellNames));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyColors,            boolType,        PropertyIndex.ApplyColors));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyLevels,            boolType,        PropertyIndex.ApplyLevels));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyLineStyles,        boolType,        PropertyIndex.ApplyLineStyles));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyLineWeights,       boolType,        PropertyIndex.ApplyLineWeights));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyTypes,             boolType,        PropertyIndex.ApplyTypes));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyFeatureDefinitions, boolType,       PropertyIndex.ApplyFeatureDefinitions));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyTransparency,      boolType,        PropertyIndex.ApplyTransparency));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyTemplates,         boolType,        PropertyIndex.ApplyTemplates));
                    m_class.Add(new LightweightProperty(PROP_Filter_ApplyElevationExclusions,boolType,       PropertyIndex.ApplyElevationExclusions));
                    // Colors, line weights and element types are integer arrays. Every other list,
                    // transparency included, is a string array, so transparency items become text
                    // on read and are parsed from text on write.
                    m_class.Add(new LightweightProperty(PROP_Filter_ColorsFilter,           intArrayType,    PropertyIndex.ColorsFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_CellNamesFilter,        stringArrayType, PropertyIndex.CellNamesFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_LevelsFilter,           stringArrayType, PropertyIndex.LevelsFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_LineStylesFilter,       stringArrayType, PropertyIndex.LineStylesFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_LineWeightsFilter,      intArrayType,    PropertyIndex.LineWeightsFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_TypesFilter,            intArrayType,    PropertyIndex.TypesFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_FeatureDefinitionFilter,stringArrayType, PropertyIndex.FeatureDefinitionFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_TransparencyFilter,     stringArrayType, PropertyIndex.TransparencyFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_TemplateFilter,         stringArrayType, PropertyIndex.TemplateFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_ElevationsFilter,       stringArrayType, PropertyIndex.ElevationsFilter));
                    m_class.Add(new LightweightProperty(PROP_Filter_CanBeRenamed,           boolType,        PropertyIndex.CanBeRenamed));
                    m_class.Add(new LightweightProperty(PROP_Filter_PersistFlag,            boolType,        PropertyIndex.PersistFlag));
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Reads the name or one element of a string list. For a list, an arrayIndex at or past the
        /// end gives a fallback value instead of an exception. For example, with LevelFilter
        /// holding two entries, index 1 returns the second entry and index 2 returns an empty
        /// string.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.LevelsFilter:
                    return arrayIndex < filter.LevelFilter.Count ? filter.LevelFilter[arrayIndex] : string.Empty;

                case PropertyIndex.LineStylesFilter:
                    return arrayIndex < filter.LineStyleFilter.Count ? filter.LineStyleFilter[arrayIndex] : string.Empty;

                case PropertyIndex.CellNamesFilter:
                    return arrayIndex < filter.CellNameFilter.Count ? filter.CellNameFilter[arrayIndex] : string.Empty;

                case PropertyIndex.FeatureDefinitionFilter:
                    return arrayIndex < filter.FeatureDefinitionFilter.Count ? filter.FeatureDefinitionFilter[arrayIndex] : string.Empty;

                case PropertyIndex.TransparencyFilter:
                    // Transparency items are stored as TransparencyFilterItem objects and returned
                    // through ToString. Past the end the fallback is the literal shown here, not
                    // an empty string.
                    return arrayIndex < filter.TransparencyFilter.Count ? filter.TransparencyFilter[arrayIndex].ToString() : "=0";

                case PropertyIndex.TemplateFilter:
                    return arrayIndex < filter.TemplateFilter.Count ? filter.TemplateFilter[arrayIndex] : string.Empty;

                case PropertyIndex.ElevationsFilter:
                    return arrayIndex < filter.ElevationsFilter.Count ? filter.ElevationsFilter[arrayIndex] : string.Empty;

                // The name is a scalar, so arrayIndex plays no part.
                case PropertyIndex.FilterName:
                    return filter.Name;

                // Unhandled indices read as an empty string.
                default:
                    return "";
                }
            }

        /// <summary>
        /// Writes to a string list ignore arrayIndex and append the value only when the list lacks
        /// it, so each list keeps first-seen order without duplicates. With LevelFilter holding A
        /// and B, writing C at index 0 gives A, B, C, while writing A leaves the list unchanged.
        /// Replacing an entry therefore takes a RemoveAt followed by a write. Tags without a case
        /// are ignored.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.LevelsFilter:
                    if (!filter.LevelFilter.Contains(value))
                        filter.LevelFilter.Add(value);
                    break;

                case PropertyIndex.LineStylesFilter:
                    if (!filter.LineStyleFilter.Contains(value))
                        filter.LineStyleFilter.Add(value);
                    break;

                case PropertyIndex.CellNamesFilter:
                    if (!filter.CellNameFilter.Contains(value))
                        filter.CellNameFilter.Add(value);
                    break;

                case PropertyIndex.FeatureDefinitionFilter:
                    if (!filter.FeatureDefinitionFilter.Contains(value))
                        filter.FeatureDefinitionFilter.Add(value);
                    break;

                case PropertyIndex.TransparencyFilter:
                    // The text is parsed through the TransparencyFilterItem constructor. Whether
                    // an equal item already exists is decided by the collection's Contains, using
                    // that type's equality.
                    var transparencyFilterItem = new TransparencyFilterItem(value);
                    if (!filter.TransparencyFilter.Contains(transparencyFilterItem))
                        filter.TransparencyFilter.Add(transparencyFilterItem);
                    break;

                case PropertyIndex.TemplateFilter:
                    if (!filter.TemplateFilter.Contains(value))
                        filter.TemplateFilter.Add(value);
                    break;

                case PropertyIndex.ElevationsFilter:
                    if (!filter.ElevationsFilter.Contains(value))
                        filter.ElevationsFilter.Add(value);
                    break;

                case PropertyIndex.FilterName:
                    filter.RenameFilter(value);
                    break;
                }
            }

        /// <summary>
        /// Supplies the element count for each array property, and scalar tags fall to the default
        /// and report zero. Each case counts the same list that the element getter for that tag
        /// indexes, so counts and element reads stay consistent.
        /// </summary>
        private static int GetCountDelegate(object instanceData, object propertyData, int unused, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.ColorsFilter:
                    return filter.ColorFilter.Count;

                case PropertyIndex.LineWeightsFilter:
                    return filter.LineWeightFilter.Count;

                case PropertyIndex.TypesFilter:
                    return filter.ElementTypeFilter.Count;

                case PropertyIndex.LevelsFilter:
                    return filter.LevelFilter.Count;

                case PropertyIndex.LineStylesFilter:
                    return filter.LineStyleFilter.Count;

                case PropertyIndex.CellNamesFilter:
                    return filter.CellNameFilter.Count;

                case PropertyIndex.FeatureDefinitionFilter:
                    return filter.FeatureDefinitionFilter.Count;

                case PropertyIndex.TransparencyFilter:
                    return filter.TransparencyFilter.Count;

                case PropertyIndex.TemplateFilter:
                    return filter.TemplateFilter.Count;

                case PropertyIndex.ElevationsFilter:
                    return filter.ElevationsFilter.Count;

                default:
                    return 0;
                }
            }

        /// <summary>
        /// Empties the list behind an array property. An instance that is not a Filter, or a scalar
        /// tag, leaves everything as it is.
        /// </summary>
        private static void ClearArray(object instancedata, object propertydata, int unused, Bentley.ECObjects.Instance.IECPropertyValue propval)
            {
            var filter = instancedata as Filter;
            if (null == filter) return;

            var propertyIndex = (PropertyIndex)propertydata;
            switch (propertyIndex)
                {
                case PropertyIndex.ColorsFilter: filter.ColorFilter.Clear(); break;
                case PropertyIndex.LineWeightsFilter: filter.LineWeightFilter.Clear(); break;
                case PropertyIndex.TypesFilter: filter.ElementTypeFilter.Clear(); break;
                case PropertyIndex.LevelsFilter: filter.LevelFilter.Clear(); break;
                case PropertyIndex.LineStylesFilter: filter.LineStyleFilter.Clear(); break;
                case PropertyIndex.CellNamesFilter: filter.CellNameFilter.Clear(); break;
                case PropertyIndex.FeatureDefinitionFilter: filter.FeatureDefinitionFilter.Clear(); break;
                case PropertyIndex.TransparencyFilter: filter.TransparencyFilter.Clear(); break;
                case PropertyIndex.TemplateFilter: filter.TemplateFilter.Clear(); break;
                case PropertyIndex.ElevationsFilter: filter.ElevationsFilter.Clear(); break;
                }
        }

        /// <summary>
        /// Removes one element by position, and any index below zero or at or past the end is
        /// ignored. With three colors, RemoveAt(2) drops the last one, while RemoveAt(3) or
        /// RemoveAt(-1) does nothing. Non-Filter instances and scalar tags are ignored as well.
        /// </summary>
        private static void RemoveAt(object instancedata, object propertydata, int index, Bentley.ECObjects.Instance.IECPropertyValue propval)
            {
            var filter = instancedata as Filter;
            if (null == filter) return;

            var propertyIndex = (PropertyIndex)propertydata;
            switch (propertyIndex)
                {
                case PropertyIndex.ColorsFilter: if (0 <= index && index < filter.ColorFilter.Count) filter.ColorFilter.RemoveAt(index); break;
                case PropertyIndex.LineWeightsFilter: if (0 <= index && index < filter.LineWeightFilter.Count) filter.LineWeightFilter.RemoveAt(index); break;
                case PropertyIndex.TypesFilter: if (0 <= index && index < filter.ElementTypeFilter.Count) filter.ElementTypeFilter.RemoveAt(index); break;
                case PropertyIndex.LevelsFilter: if (0 <= index && index < filter.LevelFilter.Count) filter.LevelFilter.RemoveAt(index); break;
                case PropertyIndex.LineStylesFilter: if (0 <= index && index < filter.LineStyleFilter.Count) filter.LineStyleFilter.RemoveAt(index); break;
                case PropertyIndex.CellNamesFilter: if (0 <= index && index < filter.CellNameFilter.Count) filter.CellNameFilter.RemoveAt(index); break;
                case PropertyIndex.FeatureDefinitionFilter: if (0 <= index && index < filter.FeatureDefinitionFilter.Count) filter.FeatureDefinitionFilter.RemoveAt(index); break;
                case PropertyIndex.TransparencyFilter: if (0 <= index && index < filter.TransparencyFilter.Count) filter.TransparencyFilter.RemoveAt(index); break;
                case PropertyIndex.TemplateFilter: if (0 <= index && index < filter.TemplateFilter.Count) filter.TemplateFilter.RemoveAt(index); break;
                case PropertyIndex.ElevationsFilter: if (0 <= index && index < filter.ElevationsFilter.Count) filter.ElevationsFilter.RemoveAt(index); break;
                }
            }

        /// <summary>
        /// No array is ever reported as fixed size. Non-Filter instances, the listed tags and every
        /// other tag all return false.
        /// </summary>
        private static bool IsFixedSizeDelegate(object instanceData, object propertyData, int unused, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            if (!(instanceData is Filter))
                {
                return false;
                }

            switch ((PropertyIndex)propertyData)
                {
                // Colors
                case PropertyIndex.ColorsFilter:
                // Levels
                case PropertyIndex.LevelsFilter:
                // LineStyles
                case PropertyIndex.LineStylesFilter:
                // LineWeights
                case PropertyIndex.LineWeightsFilter:
                // Types
                case PropertyIndex.TypesFilter:
                // Cells
                case PropertyIndex.CellNamesFilter:
                // ApplyFeatureDefinitions
                case PropertyIndex.ApplyFeatureDefinitions:
                // FeatureDefinitions
                case PropertyIndex.FeatureDefinitionFilter:
                // CanBeRenamed
                case PropertyIndex.CanBeRenamed:
                // PersistFlag
                case PropertyIndex.PersistFlag:
                // ApplyTransparency
                case PropertyIndex.ApplyTransparency:
                // TransparencyFilter
                case PropertyIndex.TransparencyFilter:
                // ApplyTemplates
                case PropertyIndex.ApplyTemplates:
                // TemplateFilter
                case PropertyIndex.TemplateFilter:
                // ApplyElevationExclusions
                case PropertyIndex.ApplyElevationExclusions:
                // ElevationsFilter
                case PropertyIndex.ElevationsFilter:
                    return false;
                }

            // Tags not listed above, such as FilterName or ApplyColors, reach this line and also
            // give false.
            return false;
            }

        /// <summary>
        /// Reads one element of an integer list. Colors and line weights are stored as uint and
        /// cast to int, which under default unchecked arithmetic turns 4294967295 into -1; element
        /// types go through Convert.ToInt32. An index past the end, or any other tag, reads as 0.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.ColorsFilter:
                    return arrayIndex < filter.ColorFilter.Count ? (int)filter.ColorFilter[arrayIndex] : 0;

                case PropertyIndex.TypesFilter:
                    return arrayIndex < filter.ElementTypeFilter.Count ? Convert.ToInt32(filter.ElementTypeFilter[arrayIndex]) : 0;

                case PropertyIndex.LineWeightsFilter:
                    return arrayIndex < filter.LineWeightFilter.Count ? (int)filter.LineWeightFilter[arrayIndex] : 0;
                }

            return 0;
            }

        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, int value)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.ColorsFilter:
                    // The int is cast back to uint, so the -1 the getter returns for 4294967295 is
                    // stored again as 4294967295 and values round-trip. As with strings,
                    // arrayIndex is ignored and only absent values are appended.
                    if (!filter.ColorFilter.Contains((uint)value))
                        filter.ColorFilter.Add((uint)value);
                    break;

                case PropertyIndex.TypesFilter:
                    // The integer is cast straight to ElementType, with no check that it names a
                    // defined member.
                    var intAsElementType = (ElementType)value;
                    if (!filter.ElementTypeFilter.Contains(intAsElementType))
                        filter.ElementTypeFilter.Add(intAsElementType);
                    break;

                case PropertyIndex.LineWeightsFilter:
                    if (!filter.LineWeightFilter.Contains((uint)value))
                        filter.LineWeightFilter.Add((uint)value);
                    break;
                }
            }

        /// <summary>
        /// Returns the boolean behind each Apply flag, CanBeRenamed or PersistFlag. Any other tag
        /// reads as false.
        /// </summary>
        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.ApplyCellNames: return filter.ApplyCellNames;
                case PropertyIndex.ApplyColors: return filter.ApplyColors;
                case PropertyIndex.ApplyLevels: return filter.ApplyLevels;
                case PropertyIndex.ApplyLineStyles: return filter.ApplyLineStyles;
                case PropertyIndex.ApplyLineWeights: return filter.ApplyLineWeights;
                case PropertyIndex.ApplyTypes: return filter.ApplyTypes;
                case PropertyIndex.ApplyFeatureDefinitions: return filter.ApplyFeatureDefinitions;
                case PropertyIndex.ApplyTransparency: return filter.ApplyTransparency;
                case PropertyIndex.ApplyTemplates: return filter.ApplyTemplates;
                case PropertyIndex.ApplyElevationExclusions: return filter.ApplyElevationExclusions;
                case PropertyIndex.CanBeRenamed: return filter.CanBeRenamed;
                case PropertyIndex.PersistFlag: return filter.PersistFlag;
                default: return false;
                }
            }

        /// <summary>
        /// Sets the matching boolean. Tags without a case are ignored, so a write to a name or
        /// array tag through this delegate changes nothing.
        /// </summary>
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
            {
            var filter = instanceData as Filter;
            var propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.ApplyColors: filter.ApplyColors = value; break;
                case PropertyIndex.ApplyCellNames: filter.ApplyCellNames = value; break;
                case PropertyIndex.ApplyLevels: filter.ApplyLevels = value; break;
                case PropertyIndex.ApplyLineStyles: filter.ApplyLineStyles = value; break;
                case PropertyIndex.ApplyLineWeights: filter.ApplyLineWeights = value; break;
                case PropertyIndex.ApplyTypes: filter.ApplyTypes = value; break;
                case PropertyIndex.ApplyFeatureDefinitions: filter.ApplyFeatureDefinitions = value; break;
                case PropertyIndex.ApplyTransparency: filter.ApplyTransparency = value; break;
                case PropertyIndex.ApplyTemplates: filter.ApplyTemplates = value; break;
                case PropertyIndex.ApplyElevationExclusions: filter.ApplyElevationExclusions = value; break;
                case PropertyIndex.CanBeRenamed: filter.CanBeRenamed = value; break;
                case PropertyIndex.PersistFlag: filter.PersistFlag = value; break;
                }
            }

        /// <summary>
        /// These tags are handed to each LightweightProperty and read back as propertyData; values
        /// start at 1 and follow declaration order. A new property needs a tag here, a name
        /// constant, an Add call in Class, and a case in each delegate serving its type. A tag
        /// missing from a switch reads as empty, zero or false and drops writes.
        /// </summary>
        private enum PropertyIndex
            {
            FilterName = 1,
            ApplyColors,
            ApplyLevels,
            ApplyLineStyles,
            ApplyLineWeights,
            ApplyTypes,
            ApplyCellNames,
            ColorsFilter,
            LevelsFilter,
            LineStylesFilter,
            LineWeightsFilter,
            TypesFilter,
            CellNamesFilter,
            ApplyFeatureDefinitions,
            FeatureDefinitionFilter,
            CanBeRenamed,
            PersistFlag,
            ApplyTransparency,
            TransparencyFilter,
            ApplyTemplates,
            TemplateFilter,
            ApplyElevationExclusions,
            ElevationsFilter,
            }
        }
    }
