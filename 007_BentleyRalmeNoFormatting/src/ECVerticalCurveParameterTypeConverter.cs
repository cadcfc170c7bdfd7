using System;
using System.Diagnostics;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a VC Parameter display value to a double value and vice-verse.
  /// </summary>
  public class ECVerticalCurveParameterTypeConverter : BaseTypeConverter
    {
    /// <summary>
    /// Built on first access and cached.
    /// </summary>
    private static IECInstance s_ExtendedType = null;
    /// <summary>Defines formatting guid.</summary>
    public const string FormatGuid = "{4774FE12-360A-491b-90B6-6571AECB1E0A}";
    /// <summary>
    /// Registers under the Distance type name, not a name of its own.
    /// </summary>
    private const string TypeName = "Civil.UserInterface.Distance";

    /// <summary>
    /// ECVertical Curve Parameter constructor, using the default format.
    /// </summary>
    public ECVerticalCurveParameterTypeConverter()
      : this(VerticalCurveParameterEntryFormat.Default)
      {
      }

    /// <summary>
    /// ECVertical Curve Parameter Type Converter
    /// </summary>
    /// <param name="flags">Format</param>
    protected ECVerticalCurveParameterTypeConverter(VerticalCurveParameterEntryFormat flags)
      : base (new Guid(FormatGuid), NaNProcessing.None)
      {
      // The entry format goes into the base converter's flags as an int.
      FlagsCore = (int)flags;
      }

    /// <summary>
    /// Gets extended type.
    /// </summary>
    public static IECInstance ExtendedType
      {
      get
        {
        if (null == s_ExtendedType)
          {
          // Only the converter is attached to the type; no editor is set.
          s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);

          Debug.Assert (s_ExtendedType != null);
          ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECVerticalCurveParameterTypeConverter));
          }

        return s_ExtendedType;
        }
      }
    }
  }
