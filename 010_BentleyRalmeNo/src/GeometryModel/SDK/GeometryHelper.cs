using System;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Unit conversion and formatting for values of the civil model (meters) in the design file's terms, and stations
    /// along an alignment. Values are converted in the model that <see cref="m_activeModel"/> names (the active model
    /// when it is not set). The host's design files keep one resolution a model (UORs in a master unit) and their master
    /// unit is the meter.
    /// </summary>
    public static class GeometryHelper
    {
        /// <summary>
        /// The model whose units the conversions use; the active model when null.
        /// </summary>
        public static DgnModel m_activeModel;

        private const double MetersPerMaster = 1.0;

        private static DgnModel Model
        {
            get { return m_activeModel ?? Session.Instance.GetActiveDgnModel(); }
        }

        private static double UorPerMaster
        {
            get { return Model.GetModelInfo().UorPerMaster; }
        }

        /// <summary>Design-file units of resolution (UORs) to meters.</summary>
        public static double ConvertUORToMeter(double uors)
        {
            return uors / UorPerMaster * MetersPerMaster;
        }

        /// <summary>Master units to meters.</summary>
        public static double ConvertMasterToMeter(double master)
        {
            return master * MetersPerMaster;
        }

        /// <summary>Meters to master units.</summary>
        public static double ConvertMeterToMaster(double meters)
        {
            return meters / MetersPerMaster;
        }

        /// <summary>
        /// The number of decimals the design file resolves in a master unit (4 for 10000 UORs a master unit).
        /// </summary>
        public static int GetDesignFilePrecision()
        {
            return Math.Max(0, (int)Math.Ceiling(Math.Log10(UorPerMaster) - 1e-9));
        }

        /// <summary>
        /// A distance in meters as master units with the design file's precision.
        /// </summary>
        public static string FormatDistance(double meters)
        {
            return ConvertMeterToMaster(meters).ToString("F" + GetDesignFilePrecision(), System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// An area in square meters as square master units with the design file's precision.
        /// </summary>
        public static string FormatArea(double squareMeters)
        {
            return ConvertMeterToMaster(ConvertMeterToMaster(squareMeters)).ToString("F" + GetDesignFilePrecision(), System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// A volume in cubic meters as cubic master units with the design file's precision.
        /// </summary>
        public static string FormatVolume(double cubicMeters)
        {
            return ConvertMeterToMaster(ConvertMeterToMaster(ConvertMeterToMaster(cubicMeters))).ToString("F" + GetDesignFilePrecision(), System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// A direction (radians counterclockwise from east, as a line gives it) as a bearing: the quadrant's north or
        /// south, the angle from it in degrees, minutes and seconds, then east or west (N 45^00'00" E).
        /// </summary>
        public static string FormatDirection(double direction)
        {
            // Azimuth: clockwise from north, in [0, 360).
            double azimuth = (90.0 - direction * 180.0 / Math.PI) % 360.0;
            if (azimuth < 0)
                azimuth += 360.0;
            string northSouth = (azimuth <= 90.0 || azimuth >= 270.0) ? "N" : "S";
            string eastWest = azimuth <= 180.0 ? "E" : "W";
            double angle;
            if (azimuth <= 90.0) angle = azimuth;
            else if (azimuth <= 180.0) angle = 180.0 - azimuth;
            else if (azimuth <= 270.0) angle = azimuth - 180.0;
            else angle = 360.0 - azimuth;
            long totalSeconds = (long)Math.Round(angle * 3600.0);
            long degrees = totalSeconds / 3600, minutes = totalSeconds / 60 % 60, seconds = totalSeconds % 60;
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} {1}^{2:00}'{3:00}\" {4}", northSouth, degrees, minutes, seconds, eastWest);
        }

        /// <summary>
        /// The station at a distance along the alignment, formatted by the engine's stationing (its equations and
        /// station format).
        /// </summary>
        public static unsafe string GetStationFromDistanceAlong(Alignment alignment, double distanceAlong)
        {
            string station = Module1.GeometryHelper_GetStationFromDistanceAlong(alignment.GetNativeP(), distanceAlong);
            GC.KeepAlive(alignment);
            return station;
        }

        /// <summary>
        /// The station of a point projected on the alignment.
        /// </summary>
        public static string GetStation(Alignment alignment, LinearPoint linearPoint)
        {
            return GetStationFromDistanceAlong(alignment, linearPoint.DistanceAlong);
        }

        /// <summary>
        /// The station of the point's perpendicular projection on the alignment.
        /// </summary>
        public static unsafe string GetStation(Alignment alignment, DPoint3d point)
        {
            double distanceAlong = Module1.GeometryHelper_ProjectPointOnAlignment(alignment.GetNativeP(), point);
            GC.KeepAlive(alignment);
            return GetStationFromDistanceAlong(alignment, distanceAlong);
        }
    }
}
