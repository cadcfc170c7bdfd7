using System;

using Bentley.Cif;
using Bentley.Cif.SDK;



namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines a representation of a speed section along the alignment.
    /// </summary>
    public abstract class SpeedSection : ModelEntity
    {
        #region Internal/Protected CTORs
        /// <summary>
        /// Protected, so only subclasses can wrap a native speed section.
        /// </summary>
        protected unsafe SpeedSection(Cif.GeometryModel.SDK.SpeedSection* native)
            :
            base((Cif.SDK.ConsensusItem*)native)
        {
        }
        #endregion

        public unsafe Cif.GeometryModel.SDK.SpeedSection* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.SpeedSection*)m_native;
        }
        #region Properties
        /// <summary>
        /// Gets or sets the station. This corresponds to the start
        /// of the section along an alignment.
        /// </summary>
        public unsafe double Station
        {
            get
            {
                // Reads the native value; a value given to the setter below is not stored.
                double result = Module1.byg(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
            // Empty: the assigned station is discarded.
            set
            {
            }
        }
        /// <summary>
        /// Sets the description for the element.
        /// </summary>
        public string Description
        {
            // Write-only property whose setter stores nothing.
            set
            {

            }
        }
        #endregion
    }
}
