/*
 * Wraps a native LiDAR importer, keeping a typed pointer beside the base TerrainImporter, and
 * defines a point classification enum plus a small class pairing a classification with a count.
 */
using System;
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.TerrainModelNET.Formats
{
    public partial class LidarImporter : TerrainImporter
    {
        private unsafe Bentley.TerrainModel.LidarImporter* m_importer;
        internal unsafe LidarImporter (Bentley.TerrainModel.LidarImporter* importer)
            : base ((Bentley.TerrainModel.TerrainImporter*)importer)
            {
            bool success = false;
            try {
                m_importer = importer;
                success = true;
                }
            finally {
                if (!success) {
                    base.Dispose (true);
                    }
                }
            }

        /// <summary>
        /// Members carry explicit numeric values; 8 and 12 have no member, so a raw value such as 8
        /// cast to Classification prints as the number rather than a name.
        /// </summary>
        public enum Classification
            {
            Created = 0,
            UnClassified = 1,
            Ground = 2,
            LowVegetation = 3,
            MediumVegetation = 4,
            HighVegetation = 5,
            Building = 6,
            LowPoint = 7,
            Water = 9,
            Rail = 10,
            RoadSurface = 11,
            WireGuard = 13,
            WireConductor = 14,
            TransmissionTower = 15,
            WireStructureConnector = 16,
            BridgeDeck = 17,
            HighNoise = 18
            };

        /// <summary>
        /// Mutable holder pairing one Classification with a UInt64 count; a new instance starts as
        /// Created with a count of 0.
        /// </summary>
        public class ClassificationInfo
            {
            Classification m_class;
            UInt64 m_count;
            public Classification Classification {get {return  m_class;} set {m_class = value;}}
            public UInt64 Count {get {return m_count;} set {m_count = value;} }
            }
        }
}
