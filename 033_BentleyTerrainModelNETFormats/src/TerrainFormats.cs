/*
 * Plain data records describing terrains. TerrainInfo carries a name, description and definition
 * flag that are read-only after construction, ImportedTerrain adds a DTM to that, and NamedTerrain
 * is a mutable bundle of a DTM with a name and an optional description.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.Geometry.SwigWrapper;
using Bentley.GeoCoordinates;
using Bentley.TerrainModel.TerrainModelSwigWrapper;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
{
    public class TerrainInfo
    {
        private String m_name;
        private String m_description;
        private bool m_hasDefinition;

        /// <summary>
        /// MarshalAs U1 marks the flag as a one-byte boolean for interop; the constructor is
        /// internal, so only this assembly creates instances.
        /// </summary>
        internal TerrainInfo(String name, String description, [MarshalAs(UnmanagedType.U1)]bool hasDefinition)
        {
            m_name = name;
            m_description = description;
            m_hasDefinition = hasDefinition;
        }

        public String Name
        {
            get
                {
                return m_name;
                }
        }
        public String Description
        {
            get
                {
                return m_description;
                }
        }
        public bool HasDefinition
            {
            // The getter's return value is also marked as a one-byte boolean, matching the
            // constructor parameter.
            [return: MarshalAs(UnmanagedType.U1)]
            get
                {
                return m_hasDefinition;
                }
            }
    }

    public class ImportedTerrain : TerrainInfo
    {
        DTM m_dtm;

        internal ImportedTerrain(DTM dtm, String name, String description, [MarshalAs(UnmanagedType.U1)]bool hasDefinition)
            : base (name, description, hasDefinition)
        {
            m_dtm = dtm;
        }
        public DTM Terrain
            {
            get
                {
                return m_dtm;
                }
            }
    }

    public class NamedTerrain
    {
        public String Name;
        public String Description;
        public DTM Terrain;

        public NamedTerrain(DTM terrain, String name, String description)
        {
            Name = name; Description = description; Terrain = terrain;
        }

        /// <summary>
        /// Shorter form for a terrain without a description; Description is set to null.
        /// </summary>
        public NamedTerrain(DTM terrain, String name)
        {
            Name = name; Description = null; Terrain = terrain;
        }
    }


}
