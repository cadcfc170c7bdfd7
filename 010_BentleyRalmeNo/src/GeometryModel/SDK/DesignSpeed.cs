using System;

using Bentley.Cif;
using Bentley.Cif.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines a representation of a design speed along the alignment.
    /// </summary>
    public abstract class DesignSpeed : ModelEntity
    {
        #region Internal/Protected CTORs
        /// <summary>
        /// Protected, so instances come only from subclasses that supply the native design speed.
        /// </summary>
        protected unsafe DesignSpeed(Cif.GeometryModel.SDK.DesignSpeed* native)
            :
            base((Cif.SDK.ConsensusItem*)native)
        {
        }
        #endregion
        /// <summary>
        /// Returns the raw native pointer; a caller must keep this wrapper alive while using it.
        /// </summary>
        public unsafe Cif.GeometryModel.SDK.DesignSpeed* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.DesignSpeed*)m_native;
        }

        #region Properties
        /// <summary>
        /// Gets or sets the starting design speed.
        /// </summary>
        public unsafe double Start
        {
            get
            {
                // The setter below stores nothing, so a value written to Start never shows up
                // here.
                double result = Module1.cdq(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
            // Empty: the assigned value is discarded.
            set
            {
            }
        }
        /// <summary>
        /// Gets or sets the ending design speed.
        /// </summary>
        public unsafe double End
        {
            get
            {
                double result = Module1.cdr(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
            // Empty: the assigned value is discarded.
            set
            {
            }
        }
        #endregion
    }
}
