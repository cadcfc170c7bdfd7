using System;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a Coordinate display value to a double value and vice-verse.
  /// </summary>
  public class ECCoordinateTypeConverter : BaseTypeConverter
    {
    /// <summary>Defines format guid.</summary>
    public const string FormatGuid = "{EB0C0C08-E854-498d-9D89-C7D700F51950}";

    /// <summary>
    /// ECCoordinate Constructor
    /// </summary>
    public ECCoordinateTypeConverter()
      : this(NaNProcessing.None)
      {
      }
    /// <summary>
    /// ECCoordinate Type Converter
    /// </summary>
    /// <param name="allowNaN">NaNProcessing Yes or No</param>
    protected ECCoordinateTypeConverter(NaNProcessing allowNaN)
      : base (new Guid(FormatGuid), allowNaN)
      {
      // Fixed flag value for coordinates; elevation uses 5 with the same format GUID.
      FlagsCore = 3;
      }

    /// <summary>
    /// ECCoordinate type converter extended type grabber.
    /// </summary>
    public static IECInstance ExtendedType
      {
      get
        {
        return ECCoordinateTypeConverter.GetExtendedType (NaNProcessing.None);
        }
      }

    /// <summary>
    /// ECCoordinate type converter extended type grabber.
    /// </summary>
    /// <param name="allowNaN">NaNProcessing Yes or No</param>
    public static IECInstance GetExtendedType(NaNProcessing allowNaN)
      {
      // The allowNaN argument is ignored; the coordinate extended type is always returned.
      return ECHelper.GetExtendedTypeForPropertyExtendedType (ECPropertyPane.PropertyExtendedType.Coordinate);
      }
    }
  }
