using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.Formatting.SDK;
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// An entity that defines the stationing along either a 
    /// geometry entity or IVariableOffsetWork entity.
    /// </summary>
    public abstract partial class Stationing : ModelEntity
    {
        #region Internal/Protected CTORs

        /// <summary>
        /// The native pointer is passed up as a ConsensusItem and held in m_native, which the typed
        /// getters below cast back to a Stationing pointer.
        /// </summary>
        protected internal unsafe Stationing(Cif.GeometryModel.SDK.Stationing* native)
            :
        base((ConsensusItem*)native)
        { }

        #endregion

        #region Virtual benign managed no-op methods so that default implementations doesn't have to be provided elsewhere

        /// <summary>
        /// The base returns 0 and changes nothing, so AddStationEquation returns 0 unless a
        /// subclass overrides this.
        /// </summary>
        protected virtual int _AddStationEquation(double dist,
            double equivalentStation, string name)
        {
            return 0;
        }
        /// <summary>
        /// Does nothing in the base, so removing by index has no effect and raises no error for any
        /// index unless overridden.
        /// </summary>
        protected virtual void _RemoveStationEquationByIndex(int index)
        {
        }
        /// <summary>
        /// Does nothing in the base, so a null, empty or unknown name is ignored unless overridden.
        /// </summary>
        protected virtual void _RemoveStationEquationByName(string name)
        {
        }
        /// <summary>
        /// Does nothing in the base, so a null equation is ignored unless overridden.
        /// </summary>
        protected virtual void _RemoveStationEquation(
            StationEquation stationEquation)
        {
        }
        #endregion

        /// <summary>
        /// Adds a new station equation.
        /// </summary>
        /// <param name="dist">
        /// The distance along in current UOR units.
        /// </param>
        /// <param name="equivalentStation">
        /// The equivalent station.
        /// </param>
        /// <param name="name">
        /// The station name.
        /// </param>
        public int AddStationEquation(double dist,
            double equivalentStation, string name)
        {
            // Public entry point; the virtual hook decides the result, and the base hook always
            // returns 0.
            return _AddStationEquation(dist, equivalentStation, name);
        }

        /// <summary>
        /// Remove the station by 0 based index.
        /// </summary>
        /// <param name="index">
        /// The station index.
        /// </param>
        public void RemoveStationEquationByIndex(int index)
        {
            _RemoveStationEquationByIndex(index);
        }

        /// <summary>
        /// Remove the station by name.
        /// </summary>
        /// <param name="name">
        /// Station name.
        /// </param>
        public void RemoveStationEquationByName(string name)
        {
            _RemoveStationEquationByName(name);
        }

        /// <summary>
        /// Remove station by station equation.
        /// </summary>
        /// <param name="stationEquation">
        /// Station equation.
        /// </param>
        public void RemoveStationEquation(StationEquation stationEquation)
        {
            _RemoveStationEquation(stationEquation);
        }
        /// <summary>
        /// Gets a value indicating if the stationing is named or not.
        /// </summary>
        /// <value>
        /// <para>True if named stationing;</para>
        /// <para>False if normal stationing.</para>
        /// </value>
        public unsafe bool IsByName
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Reads from the native object through m_native, so this wrapper must still own a
                // live native pointer.
                bool result = Module1.bzm((Cif.GeometryModel.SDK.Stationing*)m_native);
                // Keeps this wrapper reachable until the native call returns, so a finalizer
                // cannot release the native object while the call is still using it.
                GC.KeepAlive(this);
                return result;
            }
        }
        /// <summary>
        /// Gets the distance along of the beginning of this stationing.
        /// </summary>
        public unsafe double DistanceAlong
        {
            get
            {
                // Same pattern as IsByName: read from native, then KeepAlive so the wrapper
                // outlives the call.
                double result = Module1.bzl((Cif.GeometryModel.SDK.Stationing*)m_native);
                GC.KeepAlive(this);
                return result;
            }
        }
        /// <summary>
        /// Gets the beginning station.
        /// </summary>
        public unsafe double StartStation
        {
            get
            {
                double result = Module1.bzj((Cif.GeometryModel.SDK.Stationing*)m_native);
                GC.KeepAlive(this);
                return result;
            }
        }
    }
}
