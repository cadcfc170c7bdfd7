using System;
using Bentley.RalmeNo.Geometry.SDK;
using Bentley.GeometryNET;
using System.Linq;
using Bentley.GeometryNET.ProfileExtensions;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// A SecondaryAlignment is an implementation of an Alignment, whose start and end offsets are offsets from a point on another alignment.
    /// </summary>
    public abstract class SecondaryAlignment : NamedModelEntity
        {
        /// <summary>
        /// The native pointer is handed to the base, which stores it as m_native.
        /// </summary>
        internal unsafe SecondaryAlignment(Bentley.Cif.GeometryModel.SDK.SecondaryAlignment* native) : base ((Bentley.Cif.SDK.ConsensusItem*) native) {}
        /// <doc_exclude/>
        public unsafe Bentley.Cif.GeometryModel.SDK.SecondaryAlignment* GetNativeP()
            {
            // Valid only because the constructor stored a native secondary alignment.
            return (Bentley.Cif.GeometryModel.SDK.SecondaryAlignment*) m_native; 
            }

        /// <summary>
        /// Method to get starting offset.
        /// </summary>
        public unsafe double StartOffset
            {
            get
                {
                // Offset from the point on the other alignment at the start of this alignment.
                double tmp = Module1.bwh(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <summary>
        /// Method to get ending offset.
        /// </summary>
        public unsafe double EndOffset
            {
            get
                {
                double tmp = Module1.bwg(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        }
    }
