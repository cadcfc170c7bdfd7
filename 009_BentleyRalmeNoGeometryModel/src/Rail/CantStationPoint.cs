/*
 * A cant point on an alignment whose station is read from and written to a referenced
 * ConstrainedPointEntity2d. It holds cant, radius, transition and curvature in entry objects, plus
 * adverse, scissors and fixed flags. Points are chained through NextPoint and PrevPoint, and a
 * parent holder refers back to the owning CantEntity. SetDesignSpeed stores a speed and recomputes
 * the cant from the entity's constants, rounding settings and optional cant table, unless the
 * point is fixed or the entity has a mainline cant. GetRailValues gathers up to five neighbouring
 * points and asks CantCalculator for rail values at this station.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.Rail
{
    /// <summary>
    /// Defines a point along a cant and 
    /// associates it to a physical point in model space.
    /// </summary>
    public sealed class CantStationPoint : Model.Entity, IConstrainedStationPoint, IStationPoint, ICantPoint
    {
        /// <summary>
        /// Multiplying by this factor converts metres per second to kilometres per hour, for
        /// example 20 m/s becomes 72 km/h.
        /// </summary>
        const double MPS_to_KMPHR = 3.6;
        /// <summary>
        /// Scales the formula result from millimetres to metres, for example 103.68 becomes
        /// 0.10368.
        /// </summary>
        const double MM_to_Meter = 0.001;
        /// <summary>
        /// Holds the constrained point that defines this point's station. Station reads 0.0 while
        /// it holds nothing else.
        /// </summary>
        IObjectHolder m_stationPoint = new ObjectHolder(); // Reference to the ConstrainedPoint used to define our collection station.
        DistanceEntry m_cant = new DistanceEntry(0, 1);
        RadiusEntry m_radius = new RadiusEntry(0);
        OptionEntry<ICantPoint.TransitionType> m_transition = new OptionEntry<ICantPoint.TransitionType>(ICantPoint.TransitionType.Linear);
        OptionEntry<CurvatureBend> m_curvature = new OptionEntry<CurvatureBend>(CurvatureBend.Left);
        bool m_adverse = false;
        bool m_scissors = false;
        /// <summary>
        /// Once true, CalculateCant leaves Cant untouched. SetCant is the method here that sets it.
        /// </summary>
        bool m_fixed = false;
        /// <summary>
        /// These neighbour links are set only through the internal NextPoint and PrevPoint setters.
        /// Length and GetRailValues rely on them.
        /// </summary>
        private CantStationPoint m_nextPoint = null;
        private CantStationPoint m_prevPoint = null;

        IObjectHolder m_parentHolder = new ObjectHolder(); // Reference to the parent cantStationPoint list
        private double m_designSpeed = 0.0;

        private double _subComponentParameter = 0.0;
        /// <summary>
        /// The sub-component index starts at -1, while the parameter starts at 0.0, until they are
        /// assigned.
        /// </summary>
        private int _subComponentIndex = -1;

        private CantStationPoint() : base()
        {
        }

        internal static CantStationPoint Create()
        {
            return new CantStationPoint();
        }

        private CantStationPoint(ConstrainedPointEntity2d stationPoint)
             : base()
        {
            m_stationPoint.ObjectReference = stationPoint;
        }

        /// <summary>
        /// The station is not set here; it comes from the constrained point passed in, and the
        /// cant, curvature and transition come from the arguments.
        /// </summary>
        public static CantStationPoint Create(ConstrainedPointEntity2d stationPoint, double cant, CurvatureBend curvatureType, ICantPoint.TransitionType transitionType, LinearElement geometry)
        {
            return new CantStationPoint(stationPoint) { Cant = cant, Curvature = curvatureType, Transition = transitionType };
        }

        /// <summary>
        /// The getter reads the constrained point's distance along the alignment, or 0.0 when there
        /// is none. The setter writes through to that point, so it needs one to be present.
        /// </summary>
        public double Station
        {
            get
            {
                if (this.StationConstrainedPoint != null)
                {
                    return this.StationConstrainedPoint.DistanceAlong;
                }
                return 0.0;
            }
            set
            {
                this.StationConstrainedPoint.SetDistanceAlong(value);
            }
        }

        public double SubComponentParameter
        {
            get
            {
                return _subComponentParameter;
            }
            set
            {
                _subComponentParameter = value;
            }
        }

        public int SubComponentIndex
        {
            get
            {
                return _subComponentIndex;
            }
            set
            {
                _subComponentIndex = value;
            }
        }


        /// <summary>
        /// Passes this point and the geometry to StationPointHelper.SetStation, the same helper
        /// CantPointProxy.Create uses.
        /// </summary>
        public void SetStation(double station, LinearElement geometry)
        {
            StationPointHelper.SetStation(this, station, geometry);
        }

        public DistanceEntry CantEntry
        {
            get
            {
                return m_cant;
            }
        }

        public double Cant
        {
            get
            {
                return this.CantEntry.Value;
            }
            internal set
            {
                this.CantEntry.Value = value;
            }
        }

        /// <summary>
        /// A cant set by the user is marked fixed, so later design speed updates do not overwrite
        /// it. The internal Cant setter does not set Fixed.
        /// </summary>
        public void SetCant(double value)
        {
            Cant = value;
            Fixed = true;
        }

        public RadiusEntry RadiusEntry
        {
            get
            {
                return m_radius;
            }
        }

        public double Radius
        {
            get
            {
                return this.RadiusEntry.Value;
            }
            internal set
            {
                this.RadiusEntry.Value = value;
            }
        }

        /// <summary>
        /// The distance to the next point's station, for example 250 minus 100 gives 150. The last
        /// point in the chain returns 0.
        /// </summary>
        public double Length
        {
            get
            {
                if (NextPoint != null)
                {
                    return (double)(NextPoint.Station - this.Station);
                }
                return 0;
            }
        }

        public bool Adverse
        {
            get
            {
                return m_adverse;
            }
            set
            {
                m_adverse = value;
            }
        }

        public bool Scissors
        {
            get
            {
                return this.m_scissors;
            }
            internal set
            {
                this.m_scissors = value;
            }
        }

        internal bool Fixed
        {
            get
            {
                return this.m_fixed;
            }
            set
            {
                this.m_fixed = value;
            }
        }

        public ICantPoint.TransitionType Transition
        {
            get
            {
                return this.TransitionEntry.Value;
            }
            internal set
            {
                this.TransitionEntry.Value = value;
            }
        }

        internal OptionEntry<ICantPoint.TransitionType> TransitionEntry
        {
            get
            {
                return this.m_transition;
            }
            set
            {
                this.m_transition = value;
            }
        }

        public CurvatureBend Curvature
        {
            get
            {
                return this.CurvatureEntry.Value;
            }
            internal set
            {
                this.CurvatureEntry.Value = value;
            }
        }

        internal OptionEntry<CurvatureBend> CurvatureEntry
        {
            get
            {
                return this.m_curvature;
            }
            set
            {
                this.m_curvature = value;
            }
        }

        public CantStationPoint NextPoint
        {
            get
            {
                return this.m_nextPoint;
            }
            internal set
            {
                this.m_nextPoint = value;
            }
        }

        internal CantStationPoint PrevPoint
        {
            get
            {
                return this.m_prevPoint;
            }
            set
            {
                this.m_prevPoint = value;
            }
        }

        internal double DesignSpeed
        {
            get
            {
                return m_designSpeed;
            }
            set
            {
                m_designSpeed = value;
            }
        }



        /// <summary>
        /// Does nothing when cantEntity is null, so in that case DesignSpeed is not stored either.
        /// </summary>
        internal void SetDesignSpeed(double designSpeed, CantEntity cantEntity)
        {
            if (cantEntity != null)
            {
                DesignSpeed = designSpeed;
                CalculateCant(designSpeed, cantEntity);
            }
        }



        /// <summary>
        /// Calculate the cant value based on the layout formula.  It does not override a fixed cant.  The formula calculates cant
        /// directly from the design speed and the radius, unless a cant table provides a static cant for the radius.
        /// </summary>
        private void CalculateCant(double designSpeed, CantEntity cantEntity)
        {
            // The calculation is skipped for a fixed point, and also when the entity has a
            // mainline cant.
            if (!Fixed && cantEntity.MainlineCant == null)
            {
                // A radius of 0 is treated as a straight and gives a cant of 0.
                if (Radius != 0)
                {
                    double staticCantCalculated = -1.0;
                    // An infinite radius skips the table lookup. The value -1.0 then means that no
                    // static cant is available.
                    if (cantEntity.CantTable != null && !double.IsInfinity(Radius))
                    {
                        staticCantCalculated = cantEntity.CantTable.GetCantForRadius(Radius);
                    }

                    // designSpeed is converted from m/s to km/h before it is squared.
                    designSpeed *= MPS_to_KMPHR;

                    // Worked example: an AppliedConstant of 10, a speed of 20 m/s (72 km/h,
                    // squared 5184) and a radius of 500 give 10 × 5184 / 500 = 103.68, which times
                    // 0.001 is 0.10368.
                    double h = MM_to_Meter * cantEntity.AppliedConstant * (designSpeed * designSpeed) / Radius;

                    // never push the cant past the Center to Center.
                    if (h > cantEntity.CenterToCenter)
                    {
                        // Caps the cant at the entity's CenterToCenter value.
                        h = cantEntity.CenterToCenter;
                    }

                    // Rounding is applied only when a design file service is registered and the
                    // format settings found under this fixed key are non-null.
                    Bentley.ECObjects.Instance.IECInstance settings = Formatting.FormatSettingsManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"].GetSettings();
                    if (ServiceManager.Instance.GetService<CadSystem.IDesignFile>() != null && settings != null)
                    {
                        double roundingTo = settings["CantRoundingConstant"].DoubleValue;

                        // A rounding constant of zero or less, or a cant of zero, skips the
                        // rounding.
                        if (roundingTo > 0 && h != 0)
                        {
                            h = BCMath.RoundToTheNearest(roundingTo, h);
                        }
                    }

                    // use the static cant if it is available
                    if (staticCantCalculated != -1.0)
                    {
                        // A value from the cant table replaces the formula result, including any
                        // clamping or rounding of it. A table that itself returns -1.0 falls back
                        // to the formula.
                        Cant = staticCantCalculated;
                    }
                    else
                    {
                        Cant = h;
                    }
                }
                else
                {
                    // We have a straight
                    Cant = 0;
                }
            }
        }

        internal IObjectHolder ParentHolder
        {
            get
            {
                return m_parentHolder;
            }
            set
            {
                m_parentHolder = value;
            }
        }

        /// <summary>
        /// Returns null when the parent holder does not hold a CantEntity.
        /// </summary>
        public CantEntity CantEntity
        {
            get
            {
                return this.ParentHolder.ObjectReference as CantEntity;
            }
        }
        internal IObjectHolder ConstrainedPointHolder
        {
            get
            {
                return m_stationPoint;
            }
            set
            {
                m_stationPoint = value;
            }
        }

        private ConstrainedPointEntity2d StationConstrainedPoint
        {
            get
            {
                return this.m_stationPoint.ObjectReference as ConstrainedPointEntity2d;
            }
        }

        /// <summary>
        /// The explicit interface implementation exposes the private constrained point only through
        /// IConstrainedStationPoint.
        /// </summary>
        ConstrainedPointEntity2d IConstrainedStationPoint.StationConstrainedPoint
        {
            get
            {
                return this.StationConstrainedPoint;
            }
        }

        /// <summary>
        /// All three outputs are 0.0 when the point has no parent CantEntity.
        /// </summary>
        public void GetRailValues(out double leftRail, out double rightRail, out double center)
        {
            leftRail = 0.0;
            rightRail = 0.0;
            center = 0.0;

            if (CantEntity != null)
            {
                // The window holds up to two points before and two after this one, in chain order.
                // For example, the first point in the chain yields this point, its next point and
                // the one after that.
                List<ICantPoint> segments = new List<ICantPoint>();

                if (PrevPoint?.PrevPoint != null)
                {
                    segments.Add(PrevPoint.PrevPoint);
                }
                if (PrevPoint != null)
                {
                    segments.Add(PrevPoint);
                }

                segments.Add(this);

                if (NextPoint != null)
                {
                    segments.Add(NextPoint);
                }
                if (NextPoint?.NextPoint != null)
                {
                    segments.Add(NextPoint.NextPoint);
                }

                // The calculator is built from the window alone, using the entity's CenterToCenter
                // and RotateAboutValue, and is then evaluated at this point's own station.
                var cantCalc = CantCalculator.CreateSimpleCant(segments, this.CantEntity.CenterToCenter, this.CantEntity.RotateAboutValue);
                cantCalc.ComputeCantAtStation(Station, out leftRail, out rightRail, out center);
            }
        }
    }
}
