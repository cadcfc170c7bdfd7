using System;
using System.Runtime.InteropServices;

using Bentley.RalmeNo.Geometry.SDK;
using Bentley.GeometryNET;
using Bentley.GeometryNET.ProfileExtensions;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// Corridor surface.
    /// </summary>
    public abstract class CorridorSurface : FeaturizedModelEntity
        {
        /// <summary>
        /// Pointer should not cross managed and unmanaged boundary
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe CorridorSurface(Bentley.Cif.GeometryModel.SDK.CorridorSurface* native) : base ((Bentley.Cif.SDK.ConsensusItem*) native) {}

        /// <summary>
        /// Method to determine if surface is closed.
        /// </summary>
        public unsafe bool IsClosed
            {
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get
                {
                // Reads through m_native directly; it is a native corridor surface because the
                // constructor only accepts one.
                bool isClosed = Module1.bia((Bentley.Cif.GeometryModel.SDK.CorridorSurface*)m_native);
                // Keeps the wrapper alive until the native call returns, so the native surface
                // cannot be freed mid-read.
                GC.KeepAlive(this);
                return isClosed;
                }
            }
        /// <summary>
        /// Type of material that is to be placed along the surface area
        /// </summary>
        public unsafe MaterialPartSubtype MaterialSubtype
            {
            get
                {
                // The native enum is cast straight to MaterialPartSubtype, so the two enums must
                // keep the same numeric values: None 0, Replaced 1, RemovedAndReplaced 2, Removed
                // 3.
                Bentley.Cif.GeometryModel.SDK.CorridorSurface.MaterialSubtype subtype = Module1.bhz((Bentley.Cif.GeometryModel.SDK.CorridorSurface*)m_native);
                GC.KeepAlive(this);
                return (MaterialPartSubtype)subtype;
                }
            // The setter is empty, so assigning has no effect.
            set
                {
                }
            }
        /// <doc_exclude/>
        public string Description
            {
            set
                {
                }
            }
        /// <doc_exclude/>
        public string StartStation
            {
            set
                {
                }
            }
        /// <doc_exclude/>
        public string EndStation
            {
            set
                {
                }
            }
        /// <summary>
        /// Computed using start and end station and cross section templates.
        /// </summary>
        public unsafe double Volume
            {
            get
                {
                // Read from the native model; this wrapper does not compute the volume.
                double volume = Module1.bhw((Bentley.Cif.GeometryModel.SDK.CorridorSurface*)m_native);
                GC.KeepAlive(this);
                return volume;
                }
            }
        /// <summary>
        /// Method to get depth of surface.
        /// </summary>
        public unsafe double Depth
            {
            get
                {
                double depth = Module1.bhv((Bentley.Cif.GeometryModel.SDK.CorridorSurface*)m_native);
                GC.KeepAlive(this);
                return depth;
                }
            }
        /// <summary>
        /// Method to determine if surface is subset.
        /// </summary>
        public unsafe bool IsSubSurface
            {
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get
                {
                bool isSubSurface = Module1.bhu((Bentley.Cif.GeometryModel.SDK.CorridorSurface*)m_native);
                GC.KeepAlive(this);
                return isSubSurface;
                }
            }

        /// <summary>
        /// Virtual method to create a copy of this surface.
        /// </summary>
        protected virtual CorridorSurface _Clone()
            {
            // The base returns null, so Clone yields null unless a derived class overrides _Clone.
            return null;
            }
        /// <summary>
        /// Method to create a copy of this surface.
        /// </summary>
        public CorridorSurface Clone()
            {
            return _Clone();
            }

        /// <doc_exclude/>
        /// <summary>
        /// The material part subtypes that can be added to a corridor
        /// </summary>
        public enum MaterialPartSubtype : int
            {
            /// <summary>
            /// No material part.
            /// </summary>
            None = 0,
            /// <summary>
            /// Material part replaced.
            /// </summary>
            Replaced = 1,
            /// <summary>
            /// Material part removed and replaced.
            /// </summary>
            RemovedAndReplaced = 2,
            /// <summary>
            /// Material part removed.
            /// </summary>
            Removed = 3,
            }
        }
    }
