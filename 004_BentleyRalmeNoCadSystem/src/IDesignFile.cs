using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Access to file level content.
    /// </summary>
    public interface IDesignFile : IFileInfo
        {
        /// <summary>
        /// Explicitly compress the file on the disk.
        /// </summary>
        void Compress ();

        /// <summary>
        /// Gets a value indicating whether the file is read only.
        /// </summary>
        bool ReadOnly { get; }

        /// <summary>
        /// Gets a value indicating whether the file is a dwg file.
        /// </summary>
        bool DWGMode { get; }

        /// <summary>
        /// Gets the 3D global origin of the active model file.
        /// </summary>
        DPoint3d ActiveModelGlobalOrigin { get; }

        /// <summary>
        /// Get the dgnfile instance for the IDesignFile
        /// Please use CastableDgnFile.ugly to cast it to CastableDgnFile instance.
        /// </summary>
        DgnFile ActiveDgnFile { get; }

        /// <summary>
        /// The geographic coordinate system used by this IDesignFile's Active Model. Note that
        /// that expected settability of the active model implies you will also be able to set 
        /// its GeoCoordinateSystem by calling SetActiveGeoCoordinateSystem.
        /// </summary>
        /// <returns>BaseGCS.</returns>
        GeoCoordinatesNET.BaseGCS GetActiveGeoCoordinateSystem ();

        /// <summary>
        /// Sets the active geographic coordinate system.
        /// </summary>
        /// <param name="value">BaseGCS.</param>
        void SetActiveGeoCoordinateSystem (GeoCoordinatesNET.BaseGCS value);
        }
    }
