using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeStationPoint = Bentley.Cif.GeometryModel.SDK.CantStationPoint;
    using Bentley.RalmeNo.LinearGeometry;

    /// <summary>
    /// Strongly typed wrapper class for a native StationPoint.
    /// </summary>
    public abstract class CantStationPoint : ModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        internal unsafe CantStationPoint(NativeStationPoint* native)
            : base((Cif.SDK.ConsensusItem*)native)
        {
        }

        /// <summary>
        /// Treats the base handle as a cant station point; all property getters below rely on this
        /// cast.
        /// </summary>
        internal unsafe NativeStationPoint* GetNativeP()
        {
            return (NativeStationPoint*)this.m_native;
        }

        /// <summary>
        /// Gets the Station value at the valued represented by this instance.
        /// </summary>
        /// <returns>Returns the station value.</returns>
        public unsafe double Station
        {
            get
            {
                // Reads straight from the native point each time; nothing is cached on the managed
                // side.
                double dTmp = Module1.axh(GetNativeP());
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the Cant value at the valued represented by this instance.
        /// </summary>
        /// <returns>Returns the cant value.</returns>
        public unsafe double Cant
        {
            get
            {
                double dTmp = Module1.axg(GetNativeP());
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the EquilibriumCant value at the valued represented by this instance.
        /// </summary>
        /// <returns>Returns the equilibrium cant value.</returns>
        public unsafe double EquilibriumCant
        {
            get
            {
                double dTmp = Module1.bba(GetNativeP());
                GC.KeepAlive(this);
                // Keeps the wrapper alive past the native read so the native point is not freed
                // during the call.
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the LateralAcceleration.
        /// </summary>
        /// <returns>Returns the lateral acceleration.</returns>      
        public unsafe double LateralAcceleration
        {
            get
            {
                double dTmp = Module1.baz(GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the CantDeficiency.
        /// </summary>
        /// <returns>Returns the cant deficiency.</returns>
        public unsafe double CantDeficiency
        {
            get
            {
                double dTmp = Module1.bay(GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(this);
                return dTmp;
            }
        }




        /// <summary>
        /// Gets the Radius.
        /// </summary>
        /// <returns>Returns the radius.</returns>
        public unsafe double Radius
        {
            get
            {
                double dTmp = Module1.axf(GetNativeP());
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the DesignSpeed.
        /// </summary>
        /// <returns>Returns the design speed.</returns>
        public unsafe double DesignSpeed
        {
            get
            {
                double dTmp = Module1.axe(GetNativeP());
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the Transition type at the stationPoint represented by this instance.
        /// </summary>
        /// <returns>Returns the transition type at this StationPoint.</returns>
        public unsafe ICantPoint.TransitionType Transition
        {
            get
            {
                // The initial value is overwritten by the native call; only the result of that
                // call is returned.
                var result = new Bentley.Cif.LinearGeometry.BcCantPoint.TransitionType();
                ICantPoint.TransitionType CVTTemp;
                result = Module1.axd(this.GetNativeP());
                GC.KeepAlive(this);

                // Direct cast between the native and managed enums, so both must keep the same
                // numeric values.
                CVTTemp = (ICantPoint.TransitionType)result;
                return CVTTemp;
            }
        }

        /// <summary>
        /// Gets the Curvature at the stationPoint represented by this instance.
        /// </summary>
        /// <returns>Returns the curvature at this StationPoint.</returns>
        public unsafe LinearGeometry.CurvatureBend Curvature
        {
            get
            {
                var result = new Bentley.Cif.LinearGeometry.BcCurvature.Bend();
                LinearGeometry.CurvatureBend CEnumTemp;
                result = Module1.axc(this.GetNativeP());
                GC.KeepAlive(this);

                // Numeric cast, so the managed bend enum must mirror the native one value for
                // value.
                CEnumTemp = (LinearGeometry.CurvatureBend)result;
                return CEnumTemp;
            }
        }

        /// <summary>
        /// Gets the adverse flag that represents false or true of the result returned to the managed code.
        /// </summary>
        /// <returns>Returns the adverse flag.</returns>
        public unsafe bool Adverse
        {
            get
            {
                var result = false;
                result = Module1.axb(this.GetNativeP());
                GC.KeepAlive(this);

                return result;
            }
        }

        /// <summary>
        /// Gets the Scissors flag that represents false or true of the result returned to the managed code.
        /// </summary>
        /// <returns>Returns the scissors flag.</returns>
        public unsafe bool Scissors
        {
            get
            {
                var result = false;
                result = Module1.axa(this.GetNativeP());
                GC.KeepAlive(this);

                return result;
            }
        }

        /// <summary>
        /// Gets the length between this stationpoint and the next. If this instance represents the last one, returns zero.
        /// </summary>
        /// <param name="nextPoint">The next station point</param>
        /// <returns>Returns the length to the next station point.</returns>
        public unsafe double GetLength(CantStationPoint nextPoint)
        {
            // A null next point means this is the last station point, so the length is zero and
            // native code is not called.
            if (null != nextPoint)
            {
                // Both points' native handles are passed; the next point must belong to the same
                // cant to give a meaningful length.
                double dTmp = Module1.bax(GetNativeP(), nextPoint.GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(this);
                return dTmp;
            }
            GC.KeepAlive(this);
            return 0;
        }

        /// <summary>
        /// Gets the rate of change of cant between this stationpoint and the next. If this instance represents the last one, returns zero.
        /// </summary>
        /// <param name="nextPoint">The next station point</param>
        /// <returns>Returns the rate of change of cant.</returns>
        public unsafe double GetAppliedRateOfChange(CantStationPoint nextPoint)
        {
            // Zero is returned for a null next point, so a last point and a flat segment both read
            // as 0.
            if (null != nextPoint)
            {
                double dTmp = Module1.baw(GetNativeP(), nextPoint.GetNativeP());
                GC.KeepAlive(this);
                // The next point is kept alive too, since its native handle is in use during the
                // call.
                GC.KeepAlive(nextPoint);
                GC.KeepAlive(this);
                return dTmp;
            }
            GC.KeepAlive(this);
            return 0;
        }

        /// <summary>
        /// Gets the rate of change of cant deficiency between this stationpoint and the next. If this instance represents the last one, returns zero.
        /// </summary>
        /// <param name="nextPoint">The next station point</param>
        /// <returns>Returns the rate of change of cant deficiency.</returns>
        public unsafe double GetDeficiencyRateOfChange(CantStationPoint nextPoint)
        {
            // Returns zero when no next point is given instead of calling native code with a null
            // handle.
            if (null != nextPoint)
            {
                double dTmp = Module1.bav(GetNativeP(), nextPoint.GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(nextPoint);
                GC.KeepAlive(this);
                return dTmp;
            }
            GC.KeepAlive(this);
            return 0;
        }

        /// <summary>
        /// Gets the gradient between this stationpoint and the next. If this instance represents the last one, returns zero.
        /// </summary>
        /// <param name="nextPoint">The next station point</param>
        /// <returns>Returns the gradient to the next station point.</returns>
        public unsafe double GetAppliedGradient(CantStationPoint nextPoint)
        {
            // Null next point gives zero; otherwise the gradient is computed natively between the
            // two points.
            if (null != nextPoint)
            {
                double dTmp = Module1.bau(GetNativeP(), nextPoint.GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(nextPoint);
                GC.KeepAlive(this);
                return dTmp;
            }
            GC.KeepAlive(this);
            return 0;
        }
        /// <summary>
        /// Gets the subcomponent parameter for this cant point on the sub component.
        /// </summary>
        public unsafe double SubComponentParameter
        {
            get
            {
                // Reads through m_native directly, which is the same handle GetNativeP returns.
                double dTmp = Module1.bar((NativeStationPoint*)m_native);
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the subcomponent index for this cant point on which the sub component exists.
        /// </summary>
        public unsafe int SubComponentIndex
        {
            get
            {
                int iTmp = Module1.baq((NativeStationPoint*)m_native);
                GC.KeepAlive(this);
                return iTmp;
            }
        }

    }
}

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class CantStationPointCollectionBase : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeCantStationPointCollection* m_col;
        /// <summary>
        /// Rewinds the station point cursor; no-op when no native collection is held.
        /// </summary>
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeCantStationPointCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            GC.KeepAlive(this);
        }
        /// <summary>
        /// Advances over station points; false both at the end and when the collection is null.
        /// </summary>
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeCantStationPointCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            return false;
        }

        /// <summary>
        /// Native release only on explicit disposal.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Release();
            }
        }
        
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeStationPointAdaptor = Bentley.Cif.SDK.NativeCantStationPointCollection;
    using System;
    using Bentley.RalmeNo.SDK;

    // Adaptor class that will wrap a native collection
    internal class CantStationPointAdaptor : CantStationPointCollectionBase
    {
        public unsafe CantStationPointAdaptor(NativeStationPointAdaptor* col) : base(col)
        {
        }
    }
}
