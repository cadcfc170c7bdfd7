/*
 * Builds and caches the lightweight class description for the abstract volume rule, with two
 * double properties, Cut and Fill, whose parent is the geometric rule class from
 * ECBaseGeometricRuleBinder.Class. Both properties share one double type, and its getter and
 * setter delegates tell them apart by the PropertyIndex value stored as each property's data. A
 * units-conversion delegate scales both values by the cube of the coordinate scale factor, so they
 * are treated as volumes.
 */
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
  public class ECBaseDTMEntityVolumeRuleBinder
  {
    /// <summary>
    /// These strings are the class and property names registered on the lightweight class.
    /// </summary>
    const string CLASS_BaseDTMEntityVolumeRule = "BaseDTMEntityVolumeRule";
    const string PROP_BaseDTMEntityVolumeRule_Cut = "Cut";
    const string PROP_BaseDTMEntityVolumeRule_Fill = "Fill";

    /// <summary>
    /// A value of this enum is stored as each property's data, and both accessor delegates switch
    /// on it to pick the matching member.
    /// </summary>
    enum PropertyIndex
    {
      Cut,
      Fill,
    }

    /// <summary>
    /// Null until the first read of Class; that read builds the description and later reads return
    /// the same object.
    /// </summary>
    private static ModelLightweightClass m_class;

    public static ModelLightweightClass Class
    {
      get
      {
        if (m_class == null)
        {
          // Created as abstract, so no instance factory is passed, unlike the concrete rule
          // binders.
          m_class = ModelLightweightClass.CreateAbstract<BaseDTMEntityVolumeRule>(
              CLASS_BaseDTMEntityVolumeRule, ECBaseGeometricRuleBinder.Class);

          // One type instance serves both properties; the property data passed to the delegates is
          // the only thing that separates Cut from Fill.
          var doubleType = new Bentley.ECObjects.Lightweight.LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

          var cutProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
              PROP_BaseDTMEntityVolumeRule_Cut, doubleType, PropertyIndex.Cut);
          m_class.Add(cutProperty);

          var fillProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
              PROP_BaseDTMEntityVolumeRule_Fill, doubleType, PropertyIndex.Fill);
          m_class.Add(fillProperty);

          m_class.SetConvertUnitsDelegate(ConvertUnits);
        }

        return m_class;
      }
    }

    /// <summary>
    /// Cut and Fill scale by the factor cubed: with a factor of 2, a Cut of 10 becomes 10 * 2 * 2 *
    /// 2 = 80. The result is Changed even when the factor is 1.
    /// </summary>
    private static Bentley.RalmeNo.Objects.ConversionResult ConvertUnits(object instanceData,
                                                                        ConvertUnitsInfo conversionInfo)
    {
      ((instanceData as BaseDTMEntityVolumeRule)).Cut = ((instanceData as BaseDTMEntityVolumeRule)).Cut * (conversionInfo.CoordinateScaleFactor * conversionInfo.CoordinateScaleFactor * conversionInfo.CoordinateScaleFactor);
      ((instanceData as BaseDTMEntityVolumeRule)).Fill = ((instanceData as BaseDTMEntityVolumeRule)).Fill * (conversionInfo.CoordinateScaleFactor * conversionInfo.CoordinateScaleFactor * conversionInfo.CoordinateScaleFactor);

      return ConversionResult.Changed;
    }

    private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex,
                                            Bentley.ECObjects.Instance.IECPropertyValue propVal)
    {
      switch (propertyData)
      {
        case PropertyIndex.Cut:
          return (instanceData as BaseDTMEntityVolumeRule).Cut;

        case PropertyIndex.Fill:
          return (instanceData as BaseDTMEntityVolumeRule).Fill;

        // Any property data that is neither index reads as 0.0.
        default:
          return 0.0;
      }
    }

    private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex,
                                          Bentley.ECObjects.Instance.IECPropertyValue propVal,
                                          double value)
    {
      // Property data that is neither index is ignored, and nothing is written.
      switch (propertyData)
      {
        case PropertyIndex.Cut:
          (instanceData as BaseDTMEntityVolumeRule).Cut = value;
          break;

        case PropertyIndex.Fill:
          (instanceData as BaseDTMEntityVolumeRule).Fill = value;
          break;
      }
    }
  }
}
