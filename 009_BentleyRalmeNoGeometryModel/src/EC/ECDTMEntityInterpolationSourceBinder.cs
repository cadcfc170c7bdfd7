/*
 * Builds, once, the lightweight EC class through which the EC property system reads and writes a
 * DTMEntityInterpolationSource. The Class getter creates the class and wraps the static get/set
 * handlers in double and Int32 type descriptors. It then registers the relationship-holder
 * callbacks and the unit conversion, and adds each property with a PropertyIndex value as its
 * property data. When a property is accessed, the EC layer calls the handler for its type with
 * that value, and the handler switches on it to reach the matching member of the source object.
 * Only the tolerance (double) and the spot-level flag (Int32) are registered as properties.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
  {
  /// <summary>
  /// Binding class that exposes the properties of the <see cref="DTMEntityInterpolationSource"/>
  /// </summary>
  public class ECDTMEntityInterpolationSourceBinder
    {
    private const string CLASS_DTMEntityByInterpolationSource = "DTMEntityByInterpolationSource";

    /// <summary>
    /// Property names are the class name plus a suffix, for example
    /// "DTMEntityByInterpolationSource_InterpolationTolerance".
    /// </summary>
    private const string PROP_InterpolationTolerance    = CLASS_DTMEntityByInterpolationSource + "_InterpolationTolerance";
    private const string PROP_InterpolationFeature      = CLASS_DTMEntityByInterpolationSource + "_InterpolationFeature";
    private const string PROP_IncludeSpotLevels         = CLASS_DTMEntityByInterpolationSource + "_IncludeSpotLevels";

    private static ModelLightweightClass m_class;

    /// <summary>
    /// Values passed as each property's property data; the handlers cast propertyData back to this
    /// enum to choose which member to read or write.
    /// </summary>
    private enum PropertyIndex
      {
      InterpolationTolerance,
      InterpolationFeature,
      IncludeSpotLevels
      }

    /// <summary>
    /// The <see cref="ECDTMEntityInterpolationSourceBinder"/> class object
    /// </summary>
    public static ModelLightweightClass Class
      {
      get
        {
        // Built on first access and cached in m_class, so later calls return the same class with
        // its properties already added.
        if ( m_class == null )
          {
          // Reading ECDTMEntityGraphicFilterSourceBinder.Class here runs that getter, so that
          // class is built before this one. DTMEntityInterpolationSource.Create is handed over as
          // the factory for new instances.
          m_class = ModelLightweightClass.Create<DTMEntityInterpolationSource> ( CLASS_DTMEntityByInterpolationSource, ECDTMEntityGraphicFilterSourceBinder.Class, DTMEntityInterpolationSource.Create );

          LightweightDoubleType.SetDelegate setDouble = new LightweightDoubleType.SetDelegate ( SetDoubleHandler );
          LightweightDoubleType           lwDouble    = new LightweightDoubleType ( GetDoubleHandler, setDouble );

          LightweightInt32Type.SetDelegate  setInteger  = new LightweightInt32Type.SetDelegate ( SetInt32Handler );
          LightweightInt32Type              lwInteger   = new LightweightInt32Type ( GetInt32Handler, setInteger );


          // The relationship callbacks are registered on the class rather than per property, and
          // the handlers below tell relationships apart by class name.
          SetObjectHolderDelegate     setObjectHolder = new SetObjectHolderDelegate ( SetObjectHolderHandler );
          GetObjectHolderDelegate     getObjectHolder = new GetObjectHolderDelegate ( GetObjectHolderHandler );
          m_class.SetObjectHolderDelegates ( setObjectHolder, getObjectHolder );


          LightweightProperty property = new LightweightProperty ( PROP_InterpolationTolerance, lwDouble, PropertyIndex.InterpolationTolerance );
          m_class.Add ( property );

          // The spot-level flag is exposed through the Int32 type, so the Int32 handlers translate
          // between the stored bool and an int.
          property = new LightweightProperty ( PROP_IncludeSpotLevels, lwInteger, PropertyIndex.IncludeSpotLevels );
          m_class.Add ( property );

          m_class.SetConvertUnitsDelegate ( ConvertUnits );
          }

        return m_class;
        }
      }

    /// <summary>
    /// Scales only the tolerance by the coordinate scale factor, so 0.5 with a factor of 1000
    /// becomes 500. It reports Changed even when the factor is 1.
    /// </summary>
    private static ConversionResult ConvertUnits ( object instanceData, ConvertUnitsInfo conversionInfo )
      {
      ((DTMEntityInterpolationSource)instanceData).InterpolationTolerance *= conversionInfo.CoordinateScaleFactor;
      return ConversionResult.Changed;
      }

    /// <summary>
    /// Stores the holder in the point-filter or point-filter-group slot, chosen by relationship
    /// class name. Other relationships, and instances that are not a DTMEntityInterpolationSource,
    /// are ignored.
    /// </summary>
    static void SetObjectHolderHandler ( object instance, DirectedRelationship relation, IObjectHolder objectHolder )
      {
      DTMEntityInterpolationSource dtmEntityInterpSource = instance as DTMEntityInterpolationSource;

      if ( (relation.RelationshipClass).Name == "DTMEntityInterpolationSource__PointFilter" )
        {
        if ( dtmEntityInterpSource != null )
          dtmEntityInterpSource.PointFilterHolder = objectHolder;
        }
      else if ( (relation.RelationshipClass).Name == "DTMEntityInterpolationSource__PointFilterGroup" )
        {
        if ( dtmEntityInterpSource != null )
          dtmEntityInterpSource.PointFilterGroupHolder = objectHolder;
        }
      }

    /// <summary>
    /// Mirror of SetObjectHolderHandler: returns the holder stored for the named relationship, or
    /// null for any other relationship or a non-matching instance.
    /// </summary>
    static IObjectHolder GetObjectHolderHandler ( object instance, DirectedRelationship relation )
      {
      DTMEntityInterpolationSource dtmEntityInterpSource = instance as DTMEntityInterpolationSource;

      if ( (relation.RelationshipClass).Name == "DTMEntityInterpolationSource__PointFilter" )
        {
        if ( dtmEntityInterpSource != null )
          return dtmEntityInterpSource.PointFilterHolder;
        }
      else if ( (relation.RelationshipClass).Name == "DTMEntityInterpolationSource__PointFilterGroup" )
        {
        if ( dtmEntityInterpSource != null )
          return dtmEntityInterpSource.PointFilterGroupHolder;
        }

      return null;
      }

    static void SetDoubleHandler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value )
      {
      DTMEntityInterpolationSource dtmEntityInterpSource = instanceData as DTMEntityInterpolationSource;

      switch ( (PropertyIndex)propertyData )
        {
        case PropertyIndex.InterpolationTolerance:
          dtmEntityInterpSource.InterpolationTolerance = value;
          break;
        }
      }

    /// <summary>
    /// Returns 0.0 for any index other than InterpolationTolerance.
    /// </summary>
    static double GetDoubleHandler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal )
      {
      double returnVal = 0.0;

      switch ( (PropertyIndex)propertyData )
        {
        case PropertyIndex.InterpolationTolerance:
          returnVal = ((DTMEntityInterpolationSource)instanceData).InterpolationTolerance;
          break;
        }

      return returnVal;
      }

    static void SetInt32Handler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value )
      {
      DTMEntityInterpolationSource dtmEntityInterpSource = instanceData as DTMEntityInterpolationSource;

      // Convert.ToBoolean maps any nonzero value to true, so writing 5 and reading it back gives
      // 1.
      if ( (PropertyIndex)propertyData == PropertyIndex.IncludeSpotLevels )
        dtmEntityInterpSource.IncludeSpotLevels = Convert.ToBoolean ( value );
      }

    static int GetInt32Handler ( object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal )
      {
      DTMEntityInterpolationSource dtmEntityInterpSource = instanceData as DTMEntityInterpolationSource;

      // Convert.ToInt32 turns the flag into 1 or 0; any other index reads as 0.
      if ( (PropertyIndex)propertyData == PropertyIndex.IncludeSpotLevels )
        return Convert.ToInt32 ( dtmEntityInterpSource.IncludeSpotLevels );

      return 0;
      }
    }
  }
