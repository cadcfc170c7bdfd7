/*
 * Gives StationFormatSettings its public constructor and its format properties. The constructor
 * asks the native allocator for a 40-byte block and runs the native constructor in it. Each
 * property then reads or writes one field through a getter or setter native on that block pointer,
 * followed by GC.KeepAlive(this).
 */
using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// The other half of <see cref="StationFormatSettings"/>: the native settings block it owns (40 bytes, freed by
    /// DeleteNative) and the settings read and written through it.
    /// </summary>
    public partial class StationFormatSettings
    {
        public unsafe StationFormatSettings()
        {
            // The same 40-byte size GetStationFormatSettingsForModel asks for; @new is declared
            // with another pointer type, so its result is cast.
            global::Bentley.Cif.Formatting.StationFormatSettings* allocated = (global::Bentley.Cif.Formatting.StationFormatSettings*)Module1.@new(40ul);
            // When @new returns null, Construct is skipped and the pointer stays null, whereas
            // GetStationFormatSettingsForModel returns null outright in that case.
            m_stationFormatSettingsP = allocated != null ? Module1.StationFormatSettings_Construct(allocated) : null;
            // Keeps the wrapper reachable until the pointer has been stored.
            GC.KeepAlive(this);
        }

        public unsafe int Precision
        {
            // The KeepAlive after each native call keeps this object reachable until the call
            // returns.
            get { int r = Module1.StationFormatSettings_GetPrecision(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetPrecision(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }

        public unsafe int StationFormat
        {
            get { int r = Module1.StationFormatSettings_GetStationFormat(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetStationFormat(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }

        public unsafe int EquationValue
        {
            get { int r = Module1.StationFormatSettings_GetEquationValue(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetEquationValue(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }

        public unsafe char Delimiter
        {
            get { char r = Module1.StationFormatSettings_GetDelimiter(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetDelimiter(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }

        public unsafe bool OverrideUnitLengthStation
        {
            get { bool r = Module1.StationFormatSettings_GetOverrideUnitLengthStation(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetOverrideUnitLengthStation(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }

        public unsafe double UnitStationLength
        {
            get { double r = Module1.StationFormatSettings_GetUnitStationLength(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetUnitStationLength(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }
    }
}
