using System.Windows.Forms;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.ECObjects.Lightweight;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Collections;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Names of the format settings, and helpers that read unit settings from a model.
  /// </summary>
  public sealed class FormatSettingsConstants
    {
    /// <summary>The resource name of the master unit to uor value.</summary>
    public const string MasterUnitsToMeters = "MasterUnitsToMeters";
    /// <summary>The resource name of the sub unit to uor value.</summary>
    public const string SubUnitsToMeters = "SubUnitsToMeters";

    /// <summary>
    /// Resource name of the distance precision; the two names below mark that precision as a
    /// fraction or as scientific notation.
    /// </summary>
    public const string DistancePrecision = "DistancePrecision";
    public const string DistancePrecisionIsFraction = "PrecisionIsFraction";
    public const string DistancePrecisionIsScientific = "PrecisionIsScientific";
    /// <summary>The resource name of the unit distance format.</summary>
    public const string DistanceFormat = "DistanceFormat";
    /// <summary>The resource name of the unit format.</summary>
    public const string MasterUnitSymbol = "MasterUnitSymbol";
    /// <summary>The resource name of the sub distance format.</summary>
    public const string SubUnitSymbol = "SubUnitSymbol";
    /// <summary>
    /// The resource name of the unit system.
    /// </summary>
    public const string UnitSystem = "UnitSystem";

    /// <summary>The resource name of the angle precision.</summary>
    public const string AnglePrecision = "AnglePrecision";

    /// <summary>The resource name of the angle format.</summary>
    public const string AngleFormat = "AngleFormat";

    /// <summary>The resource name of the direction format.</summary>
    public const string DirectionFormat = "DirectionFormat";

    /// <summary>The resource name of the base direction.</summary>
    public const string BaseDirection = "BaseDirection";

    /// <summary>The resource name of the direction clockwise.</summary>
    public const string Clockwise = "DirectionClockwise";

    /// <summary>The resource name of the slope precision.</summary>
    public const string SlopePrecision = "SlopePrecision";

    /// <summary>The resource name of the unit slope.</summary>
    public const string UnitSlope = "UnitSlope";

    /// <summary>The resource name of the slope format.</summary>
    public const string SlopeFormat = "SlopeFormat";
    /// <summary>The resource name of the track gauge.</summary>
    public const string TrackGauge = "TrackGauge";

    /// <summary>
    /// Resource names of the station precision, format, equation and format delimiter settings.
    /// </summary>
    public const string StationPrecision = "StationPrecision";
    public const string StationFormat = "StationFormat";
    public const string StationEquation = "StationEquation";
    public const string StationFormatDelimiter = "StationFormatDelimiter";
    /// <summary>The resource name of the ratio precision.</summary>
    public const string RatioPrecision = "RatioPrecision";

    /// <summary>The resource name of the ratio format.</summary>
    public const string RatioFormat = "RatioFormat";

    /// <summary>The resource name of Area symbol since 'm^2' can be ambiguous.</summary>
    public const string SymbolArea = "SymbolArea";

    /// <summary>The resource name of the area precision.</summary>
    public const string AreaPrecision = "AreaPrecision";

    /// <summary>The resource name of Volume symbol since 'm^3' can be ambiguous.</summary>
    public const string SymbolVolume = "SymbolVolume";

    /// <summary>The resource name of the Volume precision.</summary>
    public const string VolumePrecision = "VolumePrecision";

    /// <summary>The resource name of the double precision.</summary>
    public const string DoublePrecision = "DoublePrecision";

    /// <summary>
    /// The resoure name of Time symbol; since ft/s, m/s etc can be ambiguous.
    /// </summary>
    public const string SymbolTime = "SymbolTime";
    /// <summary>The resource name of the time precision.</summary>
    public const string TimePrecision = "TimePrecision";
    /// <summary>
    /// The resource name of Units To Seconds conversion factor.
    /// </summary>
    public const string DefaultUnitsToSeconds = "DefaultUnitsToSeconds";
    /// <summary>
    /// The resource name of Units To Meters converion factor.
    /// </summary>		
    public const string DefaultUnitsToMetersPerSecond = "DefaultUnitsToMetersPerSecond";
    /// <summary>The resource name of the speed symbol.</summary>
    public const string SymbolVelocity = "SymbolVelocity";

    /// <summary>The resource name of the speed precision.</summary>
    public const string VelocityPrecision = "VelocityPrecision";

    /// <summary>The resource name of the coordinate format.</summary>
    public const string CoordinateFormat = "CoordinateFormat";

    /// <summary>The resource name of the coordinate precision.</summary>
    public const string CoordinatePrecision = "CoordinatePrecision";

    /// <summary>The resource name of the radius format.</summary>
    public const string RadiusFormat = "RadiusFormat";

    /// <summary>
    /// Resource name of the degree-of-curve length setting; the one below names the radius toggle
    /// character.
    /// </summary>
    public const string DegreeOfCurveLength = "DegreeOfCurveLength";

    public const string RadiusToggleChar = "RadiusToggleChar";

    /// <summary>The resource name of the elevation precision.</summary>
    public const string ElevationPrecision = "ElevationPrecision";

    //Profile

    /// <summary>The resource name of the profile slope format.</summary>
    public const string ProfileSlopeFormat = SlopeFormat;

    /// <summary>The resource name of the profile slope precision.</summary>
    public const string ProfileSlopePrecision = SlopePrecision;

    /// <summary>The resource name of the profile ratio format.</summary>					
    public const string ProfileRatioFormat = "ProfileRatioFormat";

    /// <summary>The resource name of the profile aspect ratio format.</summary>				
    public const string ProfileAspectRatioFormat = "ProfileAspectRatioFormat";

    /// <summary>The resource name of the profile ratio precision.</summary>						
    public const string ProfileRatioPrecision = "ProfileRatioPrecision";

    /// <summary>The resource name of the VC Parameter format.</summary>												
    public const string VCParameterFormat = "VCParameterFormat";


    // Cant
    public const string CantRoundingConstant = "CantRoundingConstant";

    /// <summary>
    /// Resource names of the rail cant settings; the two after them name the linear percent and
    /// spiral type constant.
    /// </summary>
    public const string RailCenterlineDistance = "RailCenterlineDistance";
    public const string InsideRailDistance = "InsideRailDistance";
    public const string GravityCenter = "GravityCenter";
    public const string VirtualTransitionLength = "VirtualTransitionLength";

    public const string LinearPercent = "LinearPercent";
    public const string SpiralTypeConstant = "SpiralTypeConstant";


    /// <summary>
    /// Constructor
    /// </summary>
    private FormatSettingsConstants()
      {
      }

    /// <summary>
    /// Throws when the model is null; no fallback to the active model here.
    /// </summary>
    public static double GetUorPerMeter(DgnModel model)
      {
      return model.GetModelInfo().UorPerMeter;
      }

    /// <summary>
    /// Meters per master unit, taken as the unit definition's Denominator / Numerator.
    /// </summary>
    public static double GetMasterUnitsToMeters(DgnModel model)
      {
      UnitDefinition unitDef = model.GetModelInfo().GetMasterUnit();

      // A zero or negative numerator would make the division meaningless, so 1.0 is returned
      // instead.
      if (unitDef.Numerator > 0)
        return unitDef.Denominator / unitDef.Numerator;
      return 1.0;
      }

    /// <summary>
    /// Gets the distance ratio from master unit to meter, in active model.
    /// </summary>
    /// <returns>The ratio from master unit to meter in active model.</returns>
    public static double GetMasterUnitsToMeters()
      {
      return GetMasterUnitsToMeters(Session.Instance.ActiveModel);
      }

    /// <summary>
    /// Gets the unit system that User uses in the current model.
    /// </summary>
    /// <returns>Unit system of the model's master unit.</returns>
    public static UnitSystem GetUnitSystem(DgnModel model)
      {
      // Casts the platform unit system straight to this enum, so the two enums must share numeric
      // values.
      return (UnitSystem)model.GetModelInfo().GetMasterUnit().UnitSystem;
      }

    /// <summary>
    /// Gets the unit system that User uses in the active model.
    /// </summary>
    /// <returns>Unit system of the active model, or Undefined when there is no active model.</returns>
    public static UnitSystem GetUnitSystem()
      {
      // Checks both the session and its active model so this is callable before any model is open.
      if (null != (Session.Instance == null ? null : Session.Instance.ActiveModel))
        return GetUnitSystem(Session.Instance.ActiveModel);
      else
        return Bentley.RalmeNo.Formatting.UnitSystem.Undefined;
      }

    /// <summary>
    /// Retrieves the default station format settings.
    /// </summary>
    public static IStationFormatSettings GetDefaultStationFormatSettings()
      {
      // Reads from the session with no null check, so a session must exist.
      return Session.Instance.DefaultStationFormatSettings;
      }
    }
  }
