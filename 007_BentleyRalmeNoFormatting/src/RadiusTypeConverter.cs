using System;
using System.Diagnostics;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a Radius display value to a double value and vice-verse.
  /// </summary>
  public class RadiusTypeConverter : BaseTypeConverter
    {
    /// <summary>Defines FormatGuid.</summary>
    public const string FormatGuid = "{8B9DBB50-8DA9-4087-8ACE-E78C5079C8ED}";
    private static IECInstance s_ExtendedType = null;

    /// <summary>
    /// ECRadius Constructor
    /// </summary>
    public RadiusTypeConverter()
      : this(RadiusEntryFormat.Distance)
      {
      }
    /// <summary>
    /// ECRadius Type Converter
    /// </summary>
    /// <param name="flags">Format Specification</param>
    protected RadiusTypeConverter(RadiusEntryFormat flags)
      : base (new Guid(FormatGuid), NaNProcessing.None)
      {
      FlagsCore = (int)flags;
      }

    /// <summary>
    /// ECRadius type converter extended type grabber.
    /// </summary>
    public static IECInstance ExtendedType
      {
      get
        {
        if (null == s_ExtendedType)
          {
          s_ExtendedType = ECPropertyPane.CreateExtendedType ("Radius");

          // A converter registered for "Radius" elsewhere takes precedence over this class.
          Type converterType = ECObjects.ECObjects.ExtendedTypeHelper.LocateTypeConverter ("Radius", false);
          if (null != converterType)
            {
            // Both branches assert the extended type was created before a converter is attached to
            // it.
            Debug.Assert (s_ExtendedType != null);
            ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, converterType);
            }
          else     // use default converter from this assembly
            {
            Debug.Assert (s_ExtendedType != null);
            ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (RadiusTypeConverter));
            }
          }

        return s_ExtendedType;
        }
      }
    }
  }
