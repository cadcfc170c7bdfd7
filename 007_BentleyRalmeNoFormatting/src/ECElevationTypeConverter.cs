using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a Elevation display value to a double value and vice-verse.  
  /// </summary>
  public class ECElevationTypeConverter : BaseTypeConverter
    {
    /// <summary>
    /// These names are declared here but never read by the code.
    /// </summary>
    private const string TypeName = "Civil.UserInterface.Elevation";
    private const string NaNTypeName = "Civil.UserInterface.NaN_Elevation";

    /// <summary>
    /// Get extended type
    /// </summary>
    /// <returns>IECInstance of Extended Type</returns>
    public static IECInstance ExtendedType
      {
      get
        {
        return GetExtendedType (NaNProcessing.None);
        }
      }

    /// <summary>
    /// Get extended type
    /// </summary>
    /// <param name="allowNaN">NaNProcessing Yes or No</param>
    /// <returns>IECInstance of Extended Type</returns>
    public static IECInstance GetExtendedType(NaNProcessing allowNaN)
      {
      // allowNaN is ignored and the coordinate extended type is returned, not an
      // elevation-specific one.
      return ECHelper.GetExtendedTypeForPropertyExtendedType (ECPropertyPane.PropertyExtendedType.Coordinate);
      }

    /// <summary>
    /// ECElevation Constructor
    /// </summary>
    /// <param name="processing">NaN processing</param>
    private ECElevationTypeConverter(NaNProcessing processing)
      : base(new Guid("{EB0C0C08-E854-498d-9D89-C7D700F51950}"), processing)
      {
      FlagsCore = 5;
      }

    /// <summary>
    /// Elevation Type Converter Constructor
    /// </summary>
    public ECElevationTypeConverter()
      : this(NaNProcessing.None)
      {
      }

    /// <summary>
    /// Variant that accepts NaN, reached only through the protected-constructor chain.
    /// </summary>
    private class ECNaNElevationTypeConverter : ECElevationTypeConverter
      {
      public ECNaNElevationTypeConverter():base(NaNProcessing.Allowed)
        {
        }
      }
    }
  }
