using System;

using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Instance;
using Bentley.Collections;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a Coordiante display value to a double value and vice-verse.
  /// </summary>
  public class PointTypeConverter : BaseTypeConverter
    {
    /// <summary>
    /// Cached on first access.
    /// </summary>
    private static IECInstance s_ExtendedType = null;
    /// <summary>Defines FormatGuid.</summary>
    public const string FormatGuid = "b8436e18-6500-4500-933b-2a4a61ba0b1a";

    private const string TypeName = "Civil.UserInterface.Point";

    /// <summary>
    /// Point Constructor.
    /// </summary>
    protected PointTypeConverter()
      : base (new Guid(FormatGuid), NaNProcessing.None)
      {
      }

    /// <summary>
    /// Get extended type.
    /// </summary>
    public static IECInstance ExtendedType
      {
      get
        {
        if (null == s_ExtendedType)
          {
          s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);
          // The point extended type is wired to the coordinate converter, not to this class.
          ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECCoordinateTypeConverter));
          }

        return s_ExtendedType;
        }
      }
    }
  }
