using System;

using Bentley.Cif;
using Bentley.Cif.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines a representation of a speed limit along the alignment.
    /// </summary>
    public abstract class SpeedLimit : ModelEntity
    {
        #region Internal/Protected CTORs
        /// <summary>
        /// Protected, so only subclasses can wrap a native speed limit.
        /// </summary>
        protected unsafe SpeedLimit(Cif.GeometryModel.SDK.SpeedLimit* native)
            :
            base((Cif.SDK.ConsensusItem*)native)
        {
        }
        #endregion

        public unsafe Cif.GeometryModel.SDK.SpeedLimit* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.SpeedLimit*)m_native;
        }

        /// <summary>
        /// Indicate where the speed limit is located at between the stations.
        /// </summary>
        public enum Location : int
        {
            Begin = 1, //the speed limit begins at the start station
            Mid = 2,   //the speed limit is between the stations
            End = 3    //the speed limit finishes at the end station
        }

        #region Virtual and Protected Methods

        /// <summary>
        /// Does nothing in the base, so SetEndStation has no effect unless overridden.
        /// </summary>
        protected virtual void _SetEndStation(double station)
        { }

        /// <summary>
        /// Does nothing in the base, so SetStartStation has no effect unless overridden.
        /// </summary>
        protected virtual void _SetStartStation(double station)
        { }

        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the speed of the speed limit.
        /// </summary>
        public unsafe double Speed
        {
            get
            {
                // Read from native; values given to the setter are not stored.
                double result = Module1.bxu(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
            // Empty: the assigned speed is discarded.
            set
            {
            }
        }

        /// <summary>
        /// Gets or sets the acceleration rate.
        /// </summary>
        public unsafe double Acceleration
        {
            get
            {
                double result = Module1.bxt(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
            // Empty: the assigned acceleration is discarded.
            set
            {
            }
        }
        /// <summary>
        /// Gets or sets the representation of Location.
        /// </summary>
        public unsafe SpeedLimit.Location LocationOption
        {
            get
            {
                // The native enum value is cast straight to the managed Location, which relies on
                // the two enums having the same numbers.
                Cif.GeometryModel.SDK.SpeedLimit.Location result = Module1.bxs(GetNativeP());
                GC.KeepAlive(this);
                return (SpeedLimit.Location)result;
            }
            // Empty: the assigned location is discarded.
            set
            {
            }
        }
        #endregion

        #region Non-virtual and Public Methods
        /// <summary>
        /// Sets the end station of the speedlimit.
        /// 
        /// </summary>
        /// <param name="station">
        /// The end station.
        /// </param>
        public void SetEndStation(double station)
        {
            _SetEndStation(station);
        }

        /// <summary>
        /// Sets the start station of the speedlimit.
        /// 
        /// </summary>
        /// <param name="station">
        /// The start station.
        /// </param>
        public void SetStartStation(double station)
        {
            _SetStartStation(station);
        }
        #endregion
    }
}
