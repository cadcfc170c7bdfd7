using System;
using System.Runtime.InteropServices;

using Bentley.Cif;
using Bentley.Cif.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines a representation of a speed table along the alignment.
    /// </summary>
    public abstract class SpeedTable : ModelEntity
    {
        /// <summary>
        /// Protected, so only subclasses can wrap a native speed table.
        /// </summary>
        protected unsafe SpeedTable(Cif.GeometryModel.SDK.SpeedTable* native)
            :
            base((Cif.SDK.ConsensusItem*)native)
        {
        }
        public unsafe Cif.GeometryModel.SDK.SpeedTable* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.SpeedTable*)m_native;
        }

        #region private static method

        /// <summary>
        /// Orders sections by ascending Station. Station is read twice per call, so each comparison
        /// makes up to four native calls. If either station is NaN, neither test holds and the
        /// result is 0, so the pair counts as equal.
        /// </summary>
        private static int CompareSections(SpeedSection p1, SpeedSection p2)
        {
            if (p1.Station < p2.Station)
            {
                return -1;
            }
            if (p1.Station > p2.Station)
            {
                return 1;
            }
            return 0;
        }
        #endregion

        #region Virtual and Protected methods

        /// <summary>
        /// Returns null in the base, so AddSpeedLimit yields null unless overridden; callers must
        /// check for null.
        /// </summary>
        protected virtual SpeedLimit _AddSpeedLimit(double startStation, double endStation,
            double designSpeed, double acceleration, SpeedLimit.Location location)
        {
            return null;
        }

        /// <summary>
        /// Returns null in the base, so callers must handle a null section.
        /// </summary>
        protected virtual SpeedSection _AddSpeedSection(double station, double designSpeed)
        {
            return null;
        }

        /// <summary>
        /// Overload with an end speed; the base also returns null.
        /// </summary>
        protected virtual SpeedSection _AddSpeedSection(double station, double designSpeed, double endDesignSpeed)
        {
            return null;
        }

        /// <summary>
        /// Does nothing in the base and returns nothing, so callers cannot tell whether a section
        /// was inserted.
        /// </summary>
        protected virtual void _InsertSpeedSection(double startStation, double endStation,
            double startSpeed, double endSpeed)
        { }

        /// <summary>
        /// Returns null in the base.
        /// </summary>
        protected virtual SpeedSection _InsertSpeedSection(double station, double designSpeed)
        {
            return null;
        }

        protected virtual void _RemoveSpeedLimit(SpeedLimit speedLimit)
        { }

        /// <summary>
        /// The parameter name is kept as it stands; a null section is ignored in the base.
        /// </summary>
        protected virtual void _RemoveSpeedSection(SpeedSection cantSection)
        { }
        #endregion

        #region Public methods
        /// <summary>
        /// A value indicating if the speed table is calculated or not.
        /// </summary>
        /// <returns>
        /// <para>True if Calculated</para>
        /// <para>False if Not Calculated</para>
        /// </returns>
        public unsafe bool IsCalculated
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Read from native, then KeepAlive so the table outlives the call.
                bool result = Module1.bxy(GetNativeP());
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary>
        /// Adds a speed limit section to the collection
        /// </summary>
        /// <param name="startStation">
        /// The starting station of the speed limit.
        /// </param>
        /// <param name="endStation">
        /// The end station of the speed limit.
        /// </param>
        /// <param name="acceleration">
        /// The speed limit acceleration between the stations.
        /// </param>
        /// <param name="designSpeed">
        /// The speed limit between the stations.
        /// </param>
        /// <param name="location">
        /// The location of the speed limit between the start and end station.
        /// </param>
        /// <returns>
        /// The speed limit created.
        /// </returns>
        public SpeedLimit AddSpeedLimit(double startStation, double endStation,
            double designSpeed, double acceleration, SpeedLimit.Location location)
        {
            // May return null, which is what the base hook returns.
            return _AddSpeedLimit(startStation, endStation,
                designSpeed, acceleration, location);
        }

        /// <summary>
        /// Adds an design speed section to the collection
        /// </summary>
        /// <param name="station">
        /// The station of the design speed.
        /// </param>
        /// <param name="designSpeed">
        /// The starting corridor design speed.
        /// </param>
        /// <returns>
        /// The speed section created.
        /// </returns>
        public SpeedSection AddSpeedSection(double station, double designSpeed)
        {
            return _AddSpeedSection(station, designSpeed);
        }

        /// <summary>
        /// Adds an design speed section to the collection
        /// </summary>
        /// <param name="station">
        /// The station of the design speed.
        /// </param>
        /// <param name="designSpeed">
        /// The starting corridor design speed.
        /// </param>
        /// <param name="endDesignSpeed">
        /// The ending corridor design speed.
        /// </param>
        /// <returns>
        /// The speed section created.
        /// </returns>
        public SpeedSection AddSpeedSection(double station, double designSpeed,
            double endDesignSpeed)
        {
            return _AddSpeedSection(station, designSpeed, endDesignSpeed);
        }

        /// <summary>
        /// No return value, so whether a subclass inserted a section cannot be seen here.
        /// </summary>
        public void InsertSpeedSection(double startStation, double endStation,
            double startSpeed, double endSpeed)
        {
            _InsertSpeedSection(startStation, endStation, startSpeed, endSpeed);
        }

        /// <summary>
        /// Same name as the four-argument overload, but this one returns the section or null.
        /// </summary>
        public SpeedSection InsertSpeedSection(double station, double designSpeed)
        {
            return _InsertSpeedSection(station, designSpeed);
        }

        /// <summary>
        /// Remove the speed limit section.
        /// </summary>
        /// <param name="speedLimit">
        /// The speed limit.
        /// </param>
        public void RemoveSpeedLimit(SpeedLimit speedLimit)
        {
            _RemoveSpeedLimit(speedLimit);
        }

        /// <summary>
        /// Remove the speed section.
        /// </summary>
        /// <param name="cantSection">
        /// The speed.
        /// </param>
        public void RemoveSpeedSection(SpeedSection cantSection)
        {
            _RemoveSpeedSection(cantSection);
        }
        #endregion
    }
}
