/*
 * Builds, once, the lightweight EC class through which the EC property system reads and writes the
 * settings of a DTMImportFilter. The Class getter wraps the static handlers in Int32, double and
 * Boolean type descriptors. It adds twelve properties, each tagged with a PropertyIndex value, and
 * registers the parent-relationship callbacks and the unit conversion. When a property is
 * accessed, the EC layer calls the handler for that property's type with its tag. The handler
 * switches on the tag to reach the matching filter member, converting enum-typed members to and
 * from int. The two double settings are rescaled by ConvertUnits when coordinate units change.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using static Bentley.RalmeNo.GeometryModel.DTMImportFilter;


namespace Bentley.RalmeNo.GeometryModel.EC
  {
  /// <summary>
  /// Binding class that exposes the properties of the <see cref="DTMImportFilter"/>
  /// </summary>
  public class ECDTMImportFilterBinder
    {
    private const string CLASS_DTMImportFilter  = "DTMImportFilter";

    /// <summary>
    /// These names carry no class-name prefix, and the string values are what the EC layer sees;
    /// for example PROP_MaxTileDivision is exposed as "MaxTileDivisions".
    /// </summary>
    private const string PROP_FilterType        = "FilterType";
    private const string PROP_ZTolerance        = "ZTolerance";
    private const string PROP_MinTilePoints     = "MinTilePoints";
    private const string PROP_MaxTileDivision   = "MaxTileDivisions";
    private const string PROP_StartTileLength   = "StartTileLength";
    private const string PROP_FilterGranularity = "FilterGranularity";
    private const string PROP_ReInsertPoints    = "ReInsertPoints";
    private const string PROP_PointsAfter       = "PointsAfter";
    private const string PROP_PointsBefore      = "PointsBefore";
    private const string PROP_Redution          = "Reduction";
    private const string PROP_FileUnits         = "FileUnits";
    private const string PROP_ReadOnlyUnits     = "ReadOnlyUnits";

    /// <summary>
    /// Shared by all callers once built; it stays null until the first Class access.
    /// </summary>
    private static ModelLightweightClass m_class;

    /// <summary>
    /// Tag stored as each property's property data. Each handler's switch acts only on the tags for
    /// its own value type, so any other tag falls to the default or matches no case.
    /// </summary>
    private enum PropertyIndex
      {
      FilterType,
      ZTolerance,
      MinTilePoints,
      MaxTileDivisions,
      StarTileLength,
      FilterGranularity,
      ReInsertPoints,
      PointsAfter,
      PointsBefore,
      Reduction,
      FileUnits,
      ReadOnlyUnits,
      }

    /// <summary>
    /// The <see cref="ECDTMImportFilterBinder"/> class object
    /// </summary>
    public static ModelLightweightClass Class
      {
      get
        {
        // The class is created and its properties are added on the first call; every later call
        // reuses the cached class.
        if ( m_class == null )
          {
          // ECClassBinder<ECEntityBinder>.Class is passed as the second argument.
          // DTMImportFilter.Create is passed as the factory the class uses to make new filter
          // instances.
          m_class = ModelLightweightClass.Create<DTMImportFilter> ( CLASS_DTMImportFilter, ECClassBinder<ECEntityBinder>.Class, DTMImportFilter.Create );

          LightweightDoubleType.SetDelegate setDouble = new LightweightDoubleType.SetDelegate ( SetDoubleHandler );
          LightweightDoubleType             lwDouble  = new LightweightDoubleType ( GetDoubleHandler, setDouble );

          LightweightInt32Type.SetDelegate  setInt    = new LightweightInt32Type.SetDelegate ( SetIntHandler );
          LightweightInt32Type              lwInt     = new LightweightInt32Type ( GetIntHandler, setInt );

          LightweightBooleanType.SetDelegate  setBool = new LightweightBooleanType.SetDelegate( SetBooleanHandler );
          LightweightBooleanType              lwBool  = new LightweightBooleanType ( GetBooleanHandler, setBool );

          // These callbacks cover the link from the import source back to this filter; see
          // SetObjectHolderHandler.
          SetObjectHolderDelegate     setObjectHolder = new SetObjectHolderDelegate ( SetObjectHolderHandler );
          GetObjectHolderDelegate     getObjectHolder = new GetObjectHolderDelegate ( GetObjectHolderHandler );
          m_class.SetObjectHolderDelegates ( setObjectHolder, getObjectHolder );


          // Three enum-valued settings (filter type, granularity and file units) are exposed as
          // Int32, and the Int32 handlers cast them.
          LightweightProperty property = new LightweightProperty ( PROP_FilterType, lwInt, PropertyIndex.FilterType );
          m_class.Add ( property );
          
          property = new LightweightProperty ( PROP_ZTolerance, lwDouble, PropertyIndex.ZTolerance );
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_MinTilePoints, lwInt, PropertyIndex.MinTilePoints );
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_MaxTileDivision, lwInt, PropertyIndex.MaxTileDivisions);
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_StartTileLength, lwDouble, PropertyIndex.StarTileLength);
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_FilterGranularity, lwInt, PropertyIndex.FilterGranularity);
          m_class.Add ( property );

          // ReInsertPoints and ReadOnlyUnits are the only Boolean properties; they go through the
          // Boolean handlers with no int conversion.
          property = new LightweightProperty ( PROP_ReInsertPoints, lwBool, PropertyIndex.ReInsertPoints);
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_PointsAfter, lwInt, PropertyIndex.PointsAfter);
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_PointsBefore, lwInt, PropertyIndex.PointsBefore);
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_Redution, lwInt, PropertyIndex.Reduction);
          m_class.Add ( property );

          // FileUnits is stored in DTMUnits as a FileUnit. ReadOnlyUnits, added next, is a
          // separate Boolean flag on the filter.
          property = new LightweightProperty ( PROP_FileUnits, lwInt, PropertyIndex.FileUnits);
          m_class.Add ( property );

          property = new LightweightProperty ( PROP_ReadOnlyUnits, lwBool, PropertyIndex.ReadOnlyUnits);
          m_class.Add ( property );
          
          m_class.SetConvertUnitsDelegate ( ConvertUnits );
          }

        return m_class;
        }
      }

    /// <summary>
    /// Multiplies ZTolerance and StartTileLength by the coordinate scale factor and leaves integer
    /// settings such as MinTilePoints or PointsBefore alone. For example, a factor of 0.3048 turns
    /// a ZTolerance of 1.0 into 0.3048 and a StartTileLength of 100 into 30.48. It always reports
    /// Changed.
    /// </summary>
    private static ConversionResult ConvertUnits ( object instanceData, ConvertUnitsInfo conversionInfo )
      {
      ((DTMImportFilter)instanceData).ZTolerance = ((DTMImportFilter)instanceData).ZTolerance * conversionInfo.CoordinateScaleFactor;
      ((DTMImportFilter)instanceData).StartTileLength *= conversionInfo.CoordinateScaleFactor;

      return ConversionResult.Changed;
      }

    /// <summary>
    /// Handles only the DTMEntityImportSource__DTMImportFilter relationship followed in the
    /// Backward direction, storing the holder as the filter's ParentSourceHolder. The Forward
    /// direction, other relationships and non-filter instances do nothing.
    /// </summary>
    private static void SetObjectHolderHandler ( object instance, DirectedRelationship relation, IObjectHolder objectHolder )
      {
      if ( ((relation.RelationshipClass).Name == "DTMEntityImportSource__DTMImportFilter") && ( relation.RelatedDirection == RelatedInstanceDirection.Backward ) )
        {
        DTMImportFilter importFilter = instance as DTMImportFilter;
        if ( importFilter != null )
          importFilter.ParentSourceHolder = objectHolder;
        }
      }

    /// <summary>
    /// Returns ParentSourceHolder for the same relationship and direction that
    /// SetObjectHolderHandler accepts, and null otherwise.
    /// </summary>
    private static IObjectHolder GetObjectHolderHandler(object instance, DirectedRelationship relation)
      {
      if ( ((relation.RelationshipClass).Name == "DTMEntityImportSource__DTMImportFilter") && (relation.RelatedDirection == RelatedInstanceDirection.Backward ) )
        {
        DTMImportFilter importFilter = instance as DTMImportFilter;
        if ( importFilter != null )
          return importFilter.ParentSourceHolder;
        }

      return null;
      }

    /// <summary>
    /// Writes the int-typed settings. FilterType, FilterGranularity and FileUnits are cast straight
    /// to their enum types, so by C# rules an int with no matching enum member is still stored as
    /// that number.
    /// </summary>
    private static void SetIntHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
      {
      DTMImportFilter importFilter = instanceData as DTMImportFilter;
      switch ( (PropertyIndex)propertyData )
        {
        case PropertyIndex.FilterType:
          importFilter.FileFilterType = (FilterType)value;
          break;
        case PropertyIndex.MinTilePoints:
          importFilter.MinTilePoints  = value;
          break;
        case PropertyIndex.MaxTileDivisions:
          importFilter.MaxTileDivisions = value;
          break;        
        case PropertyIndex.FilterGranularity:
          importFilter.TinFilterGranularityType = (FilterOption)value;
          break;
        case PropertyIndex.PointsAfter:
          importFilter.PointsAfter = value;
          break;     
        case PropertyIndex.PointsBefore:
          importFilter.PointsBefore = value;
          break;       
        case PropertyIndex.Reduction:
          importFilter.Reduction = value;
          break;       
        case PropertyIndex.FileUnits:
          importFilter.DTMUnits = (FileUnit)value;
          break;
        default:
        break;
        }
      }

    /// <summary>
    /// Inverse of SetIntHandler: enum members are cast back to int, so a value written through the
    /// setter reads back unchanged. Tags that are not int-typed return 0.
    /// </summary>
    private static int GetIntHandler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal )
      {
      DTMImportFilter importFilter  = instanceData as DTMImportFilter;
      switch ( (PropertyIndex)propertyData )
        {
        case PropertyIndex.FilterType:
          return (int)importFilter.FileFilterType;
        case PropertyIndex.MinTilePoints:
          return importFilter.MinTilePoints;
        case PropertyIndex.MaxTileDivisions:
          return importFilter.MaxTileDivisions;
        case PropertyIndex.FilterGranularity:
          return (int)importFilter.TinFilterGranularityType;
        case PropertyIndex.PointsAfter:
          return importFilter.PointsAfter;
        case PropertyIndex.PointsBefore:
          return importFilter.PointsBefore;
        case PropertyIndex.Reduction:
          return importFilter.Reduction;
        case PropertyIndex.FileUnits:
          return (int)importFilter.DTMUnits;
        default:
          return 0;
        }
      }

    /// <summary>
    /// Only ZTolerance and StarTileLength are double-typed; any other tag leaves the filter
    /// unchanged.
    /// </summary>
    private static void SetDoubleHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
      {
      DTMImportFilter importFilter = instanceData as DTMImportFilter;
      switch ((PropertyIndex)propertyData)
        {
        case PropertyIndex.ZTolerance:
          importFilter.ZTolerance = value;
          break;
        case PropertyIndex.StarTileLength:
          importFilter.StartTileLength = value;
          break;
        default:
          break;
        }
      }

    /// <summary>
    /// Returns 0.0 for tags that are not double-typed.
    /// </summary>
    private static double GetDoubleHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
      {
      DTMImportFilter importFilter = instanceData as DTMImportFilter;
      switch ((PropertyIndex)propertyData)
        {
        case PropertyIndex.ZTolerance:
          return importFilter.ZTolerance;
        case PropertyIndex.StarTileLength:
          return importFilter.StartTileLength;
        default:
          return 0.0;
        }
      }

    /// <summary>
    /// Sets one of the two Boolean settings; any other tag matches no case and is ignored.
    /// </summary>
    private static void SetBooleanHandler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value )
      {
      DTMImportFilter impofrtFilter = instanceData as DTMImportFilter;
      switch ( (PropertyIndex)propertyData )
        {
        case PropertyIndex.ReInsertPoints:
          impofrtFilter.ReinsertPoints = value;
          break;
        case PropertyIndex.ReadOnlyUnits:
          impofrtFilter.ReadOnlyFileUnits = value;
          break;

        }
      }

    /// <summary>
    /// Returns false for tags that are not Boolean-typed.
    /// </summary>
    private static bool GetBooleanHandler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal )
      {
      DTMImportFilter importFilter  = instanceData as DTMImportFilter;
      switch ( (PropertyIndex)propertyData )
        {
        case PropertyIndex.ReInsertPoints:
          return importFilter.ReinsertPoints;
        case PropertyIndex.ReadOnlyUnits:
          return importFilter.ReadOnlyFileUnits;
        default:
          return false;
        }
      }
    }
  }
