/*
 * Turns absolute station values into display strings and numbers. StationFomattingProvider wraps a
 * station formatter and a settings provider, both fetched from global managers by the same
 * identifier. It forwards FormatValue and Parse and reads the delimiter, precision and format from
 * the settings instance. FormatedStationProvider uses it with a plan alignment's stationing
 * entity: FormatValue produces a bare numeric station string plus a region label,
 * ConvertStationing parses that string back to a number, and the string overload reformats the
 * number and attaches the label.
 */
using System;
using System.Globalization;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.Exceptions;
using BCUtil = Bentley.Cif.LinearGeometry.BCUtil;

namespace Bentley.RalmeNo.GeometryModel
    {
    internal class StationFomattingProvider : IFormattingProvider
        {
        #region Properties
        internal IFormattingProvider ConverterStation
            {
            get;
            private set;
            }

        internal IFormatSettingsProvider StationSettings
            {
            get;
            private set;
            }

        internal IStationFormatSettings StationFormatSettings
            {
            get;
            private set;
            }

        private IECInstance StationSettingsInstance
            {
            get;
            set;
            }
        #endregion

        #region IFormattingProvider Members
        public Guid Id
            {
            get { return ConverterStation.Id; }
            }

        /// <summary>
        /// Precision used by the three-argument FormatValue and by
        /// FormatedStationProvider.FormatValue, and returned by Precision when there is no settings
        /// instance.
        /// </summary>
        internal int DefaultPprecision = 6;
        /// <summary>
        /// int.MinValue marks the format as not yet read; it is also the value Format returns when
        /// no settings instance is available.
        /// </summary>
        private int m_format = int.MinValue;

        #endregion
        public StationFomattingProvider()
            {
            // StationSettingsInstance stays null when no settings provider is found, and the
            // getters below then fall back to their defaults.
            ConverterStation = FormattingProvidersManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"];

            StationSettings = FormatSettingsManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"];
            if (StationSettings != null)
                {
                StationSettingsInstance = StationSettings.GetSettings();
                }

            // Default station settings are used here regardless of StationSettingsInstance; they
            // supply OverrideUnitLengthStation and UnitStationLength.
            StationFormatSettings = FormatSettingsConstants.GetDefaultStationFormatSettings();
            }

        private string m_delimiter = null;

        public string FormatValue(object value, object flags)
            {
            return ConverterStation.FormatValue(value, flags);
            }

        public string FormatValue(object value, object flags, int precision)
            {
            return ConverterStation.FormatValue(value, flags, null, precision);
            }

        public string FormatValue(object value, object flags, object model)
            {
            return ConverterStation.FormatValue(value, flags, model, DefaultPprecision);
            }

        public string FormatValue(object value, object flags, object model, int precision)
            {
            return ConverterStation.FormatValue(value, flags, model, precision);
            }

        /// <summary>
        /// Passes the text to the formatter's parse call.
        /// </summary>
        public object Parse(string textValue, object flags)
            {
            return ConverterStation.Parse(textValue, flags);
            }

        public string Delimiter
            {
            get
                {
                // Cached on the first read that has a settings instance; without one it stays
                // null, and FormatValue then skips delimiter removal.
                if (m_delimiter == null && StationSettingsInstance != null)
                    {
                    m_delimiter = StationSettingsInstance.GetPropertyValue("StationFormatDelimiter").StringValue;
                    }

                return m_delimiter;
                }
            }

        public int Precision
            {
            get
                {
                // Unlike Delimiter and Format, precision is read from the settings instance on
                // every call rather than cached.
                if (StationSettingsInstance != null)
                    {
                    return StationSettingsInstance.GetPropertyValue("StationPrecision").IntValue;
                    }

                return DefaultPprecision;
                }
            }

        public int Format
            {
            get
                {
                if (m_format == int.MinValue && StationSettingsInstance != null)
                    {
                    m_format = StationSettingsInstance.GetPropertyValue("StationFormat").IntValue;
                    }

                return m_format;
                }
            }
        }



    /// <summary>
    /// Station formatter bound to one plan alignment's stationing; a null alignment leaves
    /// StationingEntity null, and formatting then proceeds without stationing.
    /// </summary>
    public class FormatedStationProvider
        {
        private Stationing m_stationing;

        #region Properties
        internal StationFomattingProvider Formatting
            {
            get;
            private set;
            }

        internal StationingEntity StationingEntity
            {
            get;
            private set;
            }
        #endregion

        public FormatedStationProvider(LinearEntity2dInPlan entity)
            : this(entity, new StationFomattingProvider())
            {
            if (entity != null)
                {
                var temp = entity.StationingEntity;
                }
            }

        internal FormatedStationProvider(LinearEntity2dInPlan entity, StationFomattingProvider formattingProvider)
            {
            StationingEntity = (entity != null) ? entity.StationingEntity : null;

            Formatting = formattingProvider;
            }

        /// <summary>
        /// Produces a bare numeric station string and a region label. It formats with the
        /// stationing as flags, appends "00" to integer text when the unit-length override is on,
        /// drops a space, strips the region label and then strips the first delimiter. Always
        /// returns true.
        /// </summary>
        public bool FormatValue(double absoluteStation, out string stationStr, out string equationStr)
            {
            stationStr = "";
            equationStr = "";

            if (Stationing != null)
                {
                // The region label is "R" plus the region index for index-based stationing (index
                // 2 gives "R2"), or the region name for name-based stationing; any other method
                // leaves it empty.
                if (StationingEntity.StationingMethod == StationingEntity.StationingMethodEnum.ByRegion)
                    {
                    var sr = ((StationingByIndex)Stationing).GetStationRegionFromAbsStation(absoluteStation);
                    equationStr = "R" + sr.RegionIndex;
                    }
                else if (StationingEntity.StationingMethod == StationingEntity.StationingMethodEnum.ByName)
                    {
                    var sr = ((StationingByName)Stationing).GetStationRegionFromAbsStation(absoluteStation);
                    equationStr = sr.RegionName;
                    }

                stationStr = Formatting.FormatValue(absoluteStation, Stationing, null, Formatting.DefaultPprecision);
                }
            else
                {
                stationStr = Formatting.FormatValue(absoluteStation, null, null, Formatting.DefaultPprecision);
                }

            int dummy;
            // Example: with the override on, formatted text "12" becomes "1200"; text containing a
            // delimiter or decimal point fails TryParse and is left unchanged.
            if (Formatting.StationFormatSettings.OverrideUnitLengthStation && Int32.TryParse(stationStr, out dummy))
                {
                stationStr = stationStr + "00";
                }

            int t;
            if ((t = stationStr.IndexOf(" ")) >= 0) // Remove spaces
                {
                stationStr = stationStr.Remove(t, 1);
                }

            if (equationStr.Length > 0)
                {
                // Removes the label's first occurrence so that only the number remains.
                if ((t = stationStr.IndexOf(equationStr)) >= 0)
                    {
                    stationStr = stationStr.Remove(t, equationStr.Length);
                    }
                }

            // Removes the first delimiter, e.g. "12+34.5" becomes "1234.5"; skipped when Delimiter
            // is null.
            if (Formatting.Delimiter != null && (t = stationStr.IndexOf(Formatting.Delimiter)) >= 0)
                {
                stationStr = stationStr.Remove(t, Formatting.Delimiter.Length);
                }

            return true;
            }

        /// <summary>
        /// Always returns 0. internalStation is just the absolute station. externalStation is the
        /// stripped string parsed as a length with scale 1.0 and invariant culture, so parsing sees
        /// plain digits such as "1234.5".
        /// </summary>
        public int ConvertStationing(double absoluteStation, ref double internalStation, ref double externalStation, ref string externalEquationName)
            {
            String stationStr, equationStr;
            FormatValue(absoluteStation, out stationStr, out equationStr);

            internalStation = absoluteStation;
            externalStation = BCUtil.StringToLinear(stationStr, 1.0, CultureInfo.InvariantCulture);
            externalEquationName = equationStr;
            return 0;
            }

        /// <summary>
        /// Formats absoluteStation minus moveBack, then adds the converted moveBack to the external
        /// value, so the region label is taken at the earlier station. Example: absolute 1050 with
        /// moveBack 50 takes the label and value at 1000, then adds the converted 50 before
        /// reformatting.
        /// </summary>
        public String ConvertStationing(double absoluteStation, double moveBack)
            {
            double internalStation = 0;
            double externalStation = 0;
            String externalEquationName = "";
            String convStation;
            String externalStr = "";

            ConvertStationing(absoluteStation - moveBack, ref internalStation, ref externalStation, ref externalEquationName);
            externalStation += Helpers.ConvertUnits(moveBack);
            BCUtil.GetFormattedStation(out convStation, externalStation, Formatting.Precision, Formatting.Format, 1, Formatting.StationFormatSettings.OverrideUnitLengthStation, Formatting.StationFormatSettings.UnitStationLength);

            // With no label, the plain station is returned. A label starting with "R" on
            // index-based stationing goes after the number ("<station> R2"); any other label goes
            // before it. A label with no stationing gives an empty string.
            if (String.IsNullOrEmpty(externalEquationName))
                {
                externalStr = convStation;
                }
            else if (Stationing != null)
                {
                if (externalEquationName.StartsWith("R") && Stationing is StationingByIndex)
                    {
                    externalStr = convStation + " " + externalEquationName;
                    }
                else
                    {
                    externalStr = externalEquationName + " " + convStation;
                    }
                }
            return externalStr;
            }

        /// <summary>
        /// Reads StationingEntity.Stationing once and caches it; a null entity returns null on
        /// every call without caching anything.
        /// </summary>
        private Stationing Stationing
            {
            get
                {
                if (StationingEntity == null)
                    {
                    return null;
                    }
                if (m_stationing == null)
                    {
                    m_stationing = StationingEntity.Stationing;
                    }
                return m_stationing;
                }
            }
        }
    }
