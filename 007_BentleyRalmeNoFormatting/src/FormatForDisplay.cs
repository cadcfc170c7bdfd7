/*
 * Turns raw numbers into display strings for slopes, distances, directions, angles, coordinates,
 * volumes, areas, stations, speeds and plain doubles. Distance, area and volume inputs are in
 * meters, square meters or cubic meters, and are scaled by the model's units of resolution (uor)
 * per meter before DgnPlatform formatters built from that model format them. Overloads without a
 * model use the session's active model. Slope, plain double, vertical curve parameter, station and
 * velocity instead fetch a provider from FormattingProvidersManager by a fixed GUID key and let it
 * do the formatting.
 */
using System;
using System.Globalization;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Collections;
using Bentley.Exceptions;
using Bentley.ECObjects.UI;
using Bentley.DgnPlatformNET.Commands;
using System.Windows.Forms;
using System.Drawing.Design;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Holds only static methods; the private constructor keeps it from being instantiated.
  /// </summary>
  public sealed class FormatForDisplay
    {
    private FormatForDisplay()
      {

      }

    /// <summary>
    /// Use the formatter to get the slope for display
    /// </summary>
    public static string Slope(double slopeValue)
      {
      // The provider is looked up on every call, so it must already be registered under this key
      // in FormattingProvidersManager.
      IFormattingProvider provider = FormattingProvidersManager.Instance["{83B77A28-82B6-4e35-B731-438478B4546A}"];
      return provider.FormatValue(slopeValue, SlopeEntryFormat.Default);
      }

    public static string Distance(double distanceValue)
      {
      return Distance(distanceValue, Session.Instance.ActiveModel);
      }

    public static string Distance(double distanceValue, DistanceEntryFormat format)
      {
      return Distance(distanceValue, Session.Instance.ActiveModel, format);
      }

    public static string Distance(double distanceValue, DgnModel model)
      {
      return Distance(distanceValue, model, DistanceEntryFormat.Default);
      }

    public static string Distance(double distanceValue, DgnModel model, DistanceEntryFormat format)
      {
      DistanceFormatter df = new DistanceFormatter(model);
      df.UnitLabelFlag = true;
      // Only the first character of the culture's decimal and group separators is used; an empty
      // separator string would make the [0] index throw.
      df.DecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
      df.ThousandsSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator[0];

      // Only SubUnit changes the unit format; any other DistanceEntryFormat keeps the formatter's
      // default taken from the model.
      if (format == DistanceEntryFormat.SubUnit)
        df.UnitFormat = DgnUnitFormat.SU;

      // Example: 2.5 m in a model with 10000 uor per meter becomes 25000 uor, which the formatter
      // then shows in the model's display units.
      double uorValue = distanceValue * FormatSettingsConstants.GetUorPerMeter(model);

      return df.ToString(uorValue);
      }

    public static string Distance(double distanceValue, DgnModel model, int precision)
      {
      // Unlike the other overloads, a null model falls back to the active model here;
      // UnitLabelFlag is also left at its default, not forced on.
      if (null == model) model = Session.Instance.ActiveModel;
      DistanceFormatter df = new DistanceFormatter(model);
      df.DecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
      df.ThousandsSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator[0];

      // Precision outside 0 to 8 falls back to 3, so 12 or -1 both give three digits.
      if (precision < 0 || precision > 8)
        precision = 3;

      // Offsets the DecimalWhole enum value by the digit count; precision 2 gives DecimalWhole +
      // 2.
      df.Precision = PrecisionFormat.DecimalWhole + precision;

      double uorValue = distanceValue * FormatSettingsConstants.GetUorPerMeter(model);

      return df.ToString(uorValue);
      }

    public static string Direction(double directionValue)
      {
      return Direction(directionValue, Session.Instance.ActiveModel);
      }

    public static string Direction(double directionValue, DgnModel model)
      {
      DirectionFormatter df = new DirectionFormatter(model);
      // Input is in radians; the formatter takes its direction settings from the model.
      return df.ToStringFromRadians(directionValue);
      }

    public static string Angle(double angleValue)
      {
      return Angle(angleValue, Session.Instance.ActiveModel);
      }

    public static string Angle(double angleValue, DgnModel model)
      {
      AngleFormatter af = new AngleFormatter(model);
      return af.ToStringFromRadians(angleValue);
      }

    public static string Double(double doubleValue)
      {
      IFormattingProvider provider = FormattingProvidersManager.Instance["{2312BC85-66CD-4800-B115-AE04D839809F}"];
      // No format flags are passed, so the value is formatted with the provider's own settings.
      return provider.FormatValue(doubleValue, null);
      }

    public static string Coordinate(double coordinateValue)
      {
      return Coordinate(coordinateValue, Session.Instance.ActiveModel);
      }

    public static string Coordinate(double coordinateValue, DgnModel model)
      {
      // A coordinate is formatted exactly like a default-format distance, including the unit label
      // and uor scaling.
      return Distance(coordinateValue, model);
      }

    public static string VerticalCurveParameter(double vcpValue, int vcpFormat)
      {
      IFormattingProvider provider = FormattingProvidersManager.Instance["{4774FE12-360A-491b-90B6-6571AECB1E0A}"];
      // The integer format code goes straight to the provider; this key is the same string as
      // ECVerticalCurveParameterTypeConverter.FormatGuid.
      return provider.FormatValue(vcpValue, vcpFormat);
      }

    public static string Volume(double volumeValue)
      {
      return Volume(volumeValue, Session.Instance.ActiveModel);
      }

    public static string Volume(double volumeValue, DgnModel model)
      {
      VolumeFormatter vf = new VolumeFormatter(model);
      var uorPerMeter = FormatSettingsConstants.GetUorPerMeter(model);
      // Volume scales by uor per meter cubed: 2 cubic meters with 1000 uor per meter gives
      // 2,000,000,000.
      double uorValue = volumeValue * uorPerMeter * uorPerMeter * uorPerMeter;
      return vf.ToString(uorValue);
      }

    public static string Area(double areaValue)
      {
      return Area(areaValue, Session.Instance.ActiveModel);
      }

    public static string Area(double areaValue, DgnModel model)
      {
      AreaFormatter af = new AreaFormatter(model);
      var uorPerMeter = FormatSettingsConstants.GetUorPerMeter(model);
      // Area scales by the square: 3 square meters with 1000 uor per meter gives 3,000,000.
      double uorValue = areaValue * uorPerMeter * uorPerMeter;

      return af.ToString(uorValue);
      }

    public static string Station(double distanceAlongValue, Bentley.RalmeNo.LinearGeometry.Stationing stationing)
      {
      IFormattingProvider provider = FormattingProvidersManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"];
      // The distance along is passed unscaled, and the stationing object is the provider's format
      // argument.
      return provider.FormatValue(distanceAlongValue, stationing);
      }

    public static string Velocity(double speedValue)
      {
      return Velocity(speedValue, Session.Instance.ActiveModel);
      }

    public static string Velocity(double speedValue, DgnModel model)
      {
      IFormattingProvider provider = FormattingProvidersManager.Instance["{AB9AC2EC-0497-4721-925F-64E17E460A7C}"];
      // This is the only provider call here that also passes the model.
      return provider.FormatValue(speedValue, null, model);
      }
    }
  }
