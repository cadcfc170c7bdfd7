using System;
using System.Runtime.InteropServices;

using Bentley.Cif;
using Bentley.Cif.SDK;



namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines a representation of a speed column along the alignment.
    /// </summary>
    public abstract class SpeedColumn : ModelEntity
    {
        #region Internal/Protected CTORs
        /// <summary>
        /// Protected, so only subclasses can wrap a native speed column.
        /// </summary>
        protected unsafe SpeedColumn(Cif.GeometryModel.SDK.SpeedColumn* native)
            :
            base((Cif.SDK.ConsensusItem*)native)
        {
        }
        #endregion

        public unsafe Cif.GeometryModel.SDK.SpeedColumn* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.SpeedColumn*)m_native;
        }
        #region Properties
        /// <summary>
        /// Set name property for label.
        /// </summary>
        public string Name
        {
            // Write-only setter that stores nothing.
            set
            {
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is active.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is active; otherwise, <c>false</c>.
        /// </value>
        public unsafe bool IsActive
        {
            // U1 marshals the bool as one byte to match the native bool.
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result = Module1.bxo(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
            // Empty setter; the value it is given is discarded.
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
            }
        }

        /// <summary>
        /// Gets the index of the associated speed limit.
        /// </summary>
        public unsafe int SpeedIndex
        {
            get
            {
                // Index into the speed limits, read from native.
                int result = Module1.bxn(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is an end column.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is end column; otherwise, <c>false</c>.
        /// </value>
        public unsafe bool IsEndColumn
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool result = Module1.bxm(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
        }
        #endregion
    }
}
