using System;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// What an add-in's alignment utility reads of the station format: the settings a model keeps and unit-length stationing,
    /// and the formatter's station text both ways. Native work, as the rest of the formatter (the natives have no bodies
    /// here).
    /// </summary>
    public partial class StationFormatSettings
    {
        internal unsafe StationFormatSettings(global::Bentley.Cif.Formatting.StationFormatSettings* settingsP)
        {
            m_stationFormatSettingsP = settingsP;
            GC.KeepAlive(this);
        }

        /// <summary>The station format the model keeps, in settings of their own (null when none could be made).</summary>
        public static unsafe StationFormatSettings GetStationFormatSettingsForModel(DgnModel model)
        {
            global::Bentley.Cif.Formatting.StationFormatSettings* allocated = (global::Bentley.Cif.Formatting.StationFormatSettings*)Module1.@new(40ul);
            if (allocated == null)
                return null;
            Module1.StationFormatSettings_Construct(allocated);
            Module1.StationFormatSettings_InitForModel(allocated, (void*)model.GetNative());
            return new StationFormatSettings(allocated);
        }

        public unsafe bool UseUnitLengthStationing
        {
            get { bool r = Module1.StationFormatSettings_GetUseUnitLengthStationing(m_stationFormatSettingsP); GC.KeepAlive(this); return r; }
            set { Module1.StationFormatSettings_SetUseUnitLengthStationing(m_stationFormatSettingsP, value); GC.KeepAlive(this); }
        }
    }

    public partial class StationingFormatter
    {
        /// <summary>The station text of a distance along the alignment (meters) in the settings' format.</summary>
        public unsafe void FormatStation(ref string station, double distanceAlong, StationFormatSettings settings)
        {
            char* text = Module1.StationingFormatter_FormatStation(m_nativeFormatterP, distanceAlong, settings.GetNativeP());
            station = text == null ? string.Empty : new string(text);
            GC.KeepAlive(this);
            GC.KeepAlive(settings);
        }

        /// <summary>The distance along the alignment (meters) a station text in the settings' format stands for.</summary>
        public unsafe double ParseStation(string station, StationFormatSettings settings)
        {
            double distance;
            fixed (char* text = station)
                distance = Module1.StationingFormatter_ParseStation(m_nativeFormatterP, text, settings.GetNativeP());
            GC.KeepAlive(this);
            GC.KeepAlive(settings);
            return distance;
        }
    }
}

internal partial class Module1
{
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_InitForModel(global::Bentley.Cif.Formatting.StationFormatSettings* p0, void* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool StationFormatSettings_GetUseUnitLengthStationing(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetUseUnitLengthStationing(global::Bentley.Cif.Formatting.StationFormatSettings* p0, bool p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char* StationingFormatter_FormatStation(global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* p0, double p1, global::Bentley.Cif.Formatting.StationFormatSettings* p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double StationingFormatter_ParseStation(global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* p0, char* p1, global::Bentley.Cif.Formatting.StationFormatSettings* p2);
}
