using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System.Globalization;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a ProfileRatio display value to double value and vice-verse as specified by ECTypeConverter used to format the value.
  /// </summary>
  public class ProfileRatioTypeConverter : ECCustomFormatTypeConverter
    {
    /// <summary>
    /// Built on first access of ExtendedType and reused after that.
    /// </summary>
    private static IECInstance s_ExtendedType = null;

    /// <summary>
    /// Defines Format guid.
    /// </summary>
    public const string FormatGuid = "{D158E1A3-9E82-4b9f-90E4-0865E4D80FAE}";

    /// <summary>
    /// Defines static extended type name "Civil.UserInterface.ProfileRatio".
    /// </summary>
    public const string TypeName = "Civil.UserInterface.ProfileRatio";
    /// <summary>
    /// Property that will contstruct (once if its null) and return extended data type as a IECInstance.
    /// </summary>
    public static IECInstance ExtendedType
      {
      get
        {
        if (null == s_ExtendedType)
          {
          s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);
          ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ProfileRatioTypeConverter));
          }

        return s_ExtendedType;
        }
      }

    /// <summary>
    /// Formats through the provider keyed by FormatGuid; a null value gives an empty string.
    /// </summary>
    public override string ConvertToString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
      {
      if (value == null)
        return string.Empty;

      return FormattingProvidersManager.Instance[FormatGuid].FormatValue (value, null);
      }

    public override object ConvertFromString (IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
      {
      // Parsing has no null guard and leaves null handling to the provider.
      return FormattingProvidersManager.Instance[FormatGuid].Parse(value, null);
      }
    }
  }
