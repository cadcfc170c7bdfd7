// Members of the cant calculator the geometry model's cant entity and station points call: the cant projected
// from a mainline onto another alignment between two stations, the mainline point at a station of such a cant, and the
// rail and center values at a station. The cant is computed by the native engine (declared without bodies, as the
// calculator's other natives).
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class CantCalculator
    {
        /// <summary>The cant of the mainline's points projected onto the alignment between the start and stop stations.</summary>
        public static unsafe CantCalculator CreateProjectedCant(IEnumerable<ICantPoint> mainlinePoints, double centerToCenter, RotateAbout rotateAbout,
            LinearElement mainlineGeometry, LinearElement geometry, double startStation, double stopStation)
        {
            using (CantCalculator mainline = CreateSimpleCant(mainlinePoints, centerToCenter, rotateAbout))
            {
                BcCant* projected = NativeCant.CreateProjectedCant(mainline.GetNative(), mainlineGeometry.GetNativeElement(), geometry.GetNativeElement(),
                    startStation, stopStation);
                GC.KeepAlive(mainline);
                GC.KeepAlive(mainlineGeometry);
                GC.KeepAlive(geometry);
                return projected == null ? null : new CantCalculator(projected);
            }
        }

        /// <summary>The mainline's cant point at the station of this (projected) cant; false when there is none.</summary>
        public unsafe bool TryGetMainlinePoint(double station, out ICantPoint point)
        {
            MainlinePoint found = new MainlinePoint();
            double mainlineStation, cant;
            int transition, curvature;
            bool adverse, scissors;
            bool exists = NativeCant.GetMainlinePoint(m_native, station, &mainlineStation, &cant, &transition, &curvature, &adverse, &scissors);
            GC.KeepAlive(this);
            found.m_station = mainlineStation;
            found.m_cant = cant;
            found.m_transition = (ICantPoint.TransitionType)transition;
            found.m_curvature = (CurvatureBend)curvature;
            found.m_adverse = adverse;
            found.m_scissors = scissors;
            point = exists ? found : null;
            return exists;
        }

        /// <summary>The left and right rail and center elevations of the cant at the station.</summary>
        public unsafe void ComputeCantAtStation(double station, out double leftRail, out double rightRail, out double center)
        {
            double left, right, middle;
            NativeCant.ComputeCantAtStation(m_native, station, &left, &right, &middle);
            GC.KeepAlive(this);
            leftRail = left;
            rightRail = right;
            center = middle;
        }

        private sealed class MainlinePoint : ICantPoint
        {
            internal double m_station, m_cant;
            internal ICantPoint.TransitionType m_transition;
            internal CurvatureBend m_curvature;
            internal bool m_adverse, m_scissors;

            public double Station { get { return m_station; } }
            public double Cant { get { return m_cant; } }
            public ICantPoint.TransitionType Transition { get { return m_transition; } }
            public CurvatureBend Curvature { get { return m_curvature; } }
            public bool Adverse { get { return m_adverse; } }
            public bool Scissors { get { return m_scissors; } }
        }
    }

    internal static unsafe class NativeCant
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern BcCant* CreateProjectedCant(BcCant* mainline, IBcLinearEl* mainlineGeometry, IBcLinearEl* geometry, double startStation, double stopStation);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern bool GetMainlinePoint(BcCant* cant, double station, double* mainlineStation, double* cantValue, int* transition, int* curvature,
            bool* adverse, bool* scissors);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void ComputeCantAtStation(BcCant* cant, double station, double* leftRail, double* rightRail, double* center);
    }
}
