using System;

using Bentley.Cif;
using Bentley.Cif.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Basic entity that defines the location of an entity along a given alignment.
    /// </summary>
    public abstract class StationPoint : ModelEntity
    {
        #region Internal/Protected CTORs

        /// <summary>
        /// Internal, so only code in this assembly can create station points; the native pointer is
        /// stored as a ConsensusItem.
        /// </summary>
        internal unsafe StationPoint(Cif.GeometryModel.SDK.StationPoint* native)
        : base((ConsensusItem*)native)
        { }

        #endregion
        /// <summary>
        /// Casts m_native back to the station point type; the cast is only valid because the
        /// constructor took this type.
        /// </summary>
        internal unsafe Cif.GeometryModel.SDK.StationPoint* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.StationPoint*)m_native;
        }

        #region Properties
        /// <summary>
        /// Gets the station of the point.
        /// </summary>
        public unsafe double Station
        {
            get
            {
                // GetNativeP yields a raw pointer, so the KeepAlive that follows is what keeps the
                // wrapper, and its native object, alive during the call.
                double result = Module1.byq(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
        }
        /// <summary>
        /// Gets the parameter used to locate a component in a composite entity.
        /// </summary>
        public unsafe double SubComponentParameter
        {
            get
            {
                double result = Module1.byp(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
        }
        /// <summary>
        /// Gets the index of the component that this instance is located on.
        /// </summary>
        public unsafe int SubComponentIndex
        {
            get
            {
                int result = Module1.byo(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
        }
        #endregion
    }
}
