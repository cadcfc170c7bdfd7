/*
 * Holds one cant point behind the ICantPoint interface as read-only values: a station, a cant, a
 * transition type, a curvature bend and two flags. Each is exposed through a virtual getter that
 * returns its private field unchanged.
 */
using System.Runtime.InteropServices;
using Bentley.Cif.LinearGeometry;
using CifDotNet.Interop;

namespace Bentley
    {
    namespace RalmeNo
        {
        namespace LinearGeometry
            {
            internal class CantPointInfo : ICantPoint
                {
                private double m_station;

                private double m_cant;

                /// <summary>
                /// Typed with the enum nested in ICantPoint, so its values are the ones that
                /// interface defines.
                /// </summary>
                private ICantPoint.TransitionType m_transitionType;

                private CurvatureBend m_curvature;

                private bool m_adverse;

                private bool m_scissors;

                public virtual double Station
                    {
                    get { return m_station; }
                    }

                public virtual double Cant
                    {
                    get { return m_cant; }
                    }

                public virtual ICantPoint.TransitionType Transition
                    {
                    get { return m_transitionType; }
                    }

                public virtual CurvatureBend Curvature
                    {
                    get { return m_curvature; }
                    }

                public virtual bool Adverse
                    {
                    // The getter's return is marshalled as a one-byte unmanaged boolean, the same
                    // as for Scissors below.
                    [return: MarshalAs(UnmanagedType.U1)]
                    get { return m_adverse; }
                    }

                public virtual bool Scissors
                    {
                    [return: MarshalAs(UnmanagedType.U1)]
                    get { return m_scissors; }
                    }
                }
            }
        }
    }
