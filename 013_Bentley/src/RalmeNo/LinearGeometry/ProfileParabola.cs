namespace Bentley.RalmeNo.LinearGeometry
    {
        using System;
        using Bentley.GeometryNET;
        using Bentley.Cif.LinearGeometry;

        /// <summary>
        /// Profile Parabola type.
        /// </summary>
        public unsafe partial class ProfileParabola : ProfilePrimitiveElement, IReversible
        {
            private IBcVLinearParabola* GetUnmanaged()
            {
                return (IBcVLinearParabola*)this.getBcLinearEl();
            }
            internal ProfileParabola(IBcVLinearParabola* bcProfileParabola) : base((IBcVLinearEl*)bcProfileParabola)
                {
                }

            /// <summary>
            /// Returns the projected length
            /// </summary>
            public override double ProjectedLength
            {
                // The length is taken from the parameter span, for example |60 − (−40)| = 100, not
                // from the native projected length.
                get { return Math.Abs(EndParameter - StartParameter); }
            }

            /// <summary>
            /// Gets the left tangent.
            /// </summary>
            public DPoint3d LeftTangent
            {
                get { return StartPoint.Tangent; }
            }
            /// <summary>
            /// Gets the right tangent.
            /// </summary>
            public DPoint3d RightTangent
            {
                get { return EndPoint.Tangent; }
            }

            /// <summary>
            /// Gets the left slope.
            /// </summary>
            public double StartSlope
            {
                get
                {
                DPoint3d tangent = StartPoint.Tangent;
                // A vertical tangent (X = 0) gives infinity or NaN, since there is no guard.
                return tangent.Y / tangent.X;
                }
            }

            /// <summary>
            /// Gets the right slope.
            /// </summary>
            public double EndSlope
            {
                get
                {
                DPoint3d tangent = EndPoint.Tangent;
                return tangent.Y / tangent.X;
                }
            }

            #region Methods
            /// <summary>
            /// Creates a vertical parabola defined by start point, end point and center point.
            /// </summary>
            /// <param name="startPoint">Start Station/Elevation (Z) point</param>
            /// <param name="endPoint">End Station/Elevation (Z) point</param>
            /// <param name="thruPoint">Mid-point</param>
            /// <returns></returns>
            public new static ProfileParabola Create3 (DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint)
                {
                // The points are shifted so that thruPoint is the origin, which simplifies solving
                // for the vertex.
                DPoint3d local_sv = (DPoint3d)(startPoint - thruPoint);
                DPoint3d local_ev = (DPoint3d)(endPoint - thruPoint);

                // Method from the curve variance document
                double denominator = local_sv.Y * 4.0 * (local_sv.X - local_ev.X) - local_sv.X * 4.0 * (local_sv.Y - local_ev.Y);

                // Collinear or degenerate inputs make the denominator near zero, so no parabola is
                // returned.
                if (BCMath.DoublesNearEqual(denominator, 0.0, 1e-09))
                    {
                    return null;
                    }

                double a = 2.0 * (local_sv.X * local_sv.X * (local_sv.X - local_ev.X) - local_sv.X * (local_sv.X * local_sv.X - local_ev.X * local_ev.X)) / denominator;
                // A near-zero a would make the curvature 1/(2a) blow up, so this also returns
                // null.
                if (BCMath.DoublesNearEqual(a, 0.0, 1e-09))
                    {
                    return null;
                    }

                DPoint3d ptOnVC = new DPoint3d();
                ptOnVC.X = 2.0 * (local_sv.Y * (local_sv.X * local_sv.X - local_ev.X * local_ev.X) - local_sv.X * (local_sv.Y - local_ev.Y) * local_sv.X) / denominator;
                // The vertex elevation comes from y = x²/(2a) through the end point; the vertex is
                // then moved back to global coordinates.
                ptOnVC.Y = local_ev.Y - (local_ev.X - ptOnVC.X) * (local_ev.X - ptOnVC.X) / 2.0 / a;
                ptOnVC = ptOnVC + thruPoint;

                // The start and end parameters are X offsets from the vertex, so negative values
                // lie before it.
                return new ProfileParabola(ptOnVC, 1.0 / (a * 2.0), startPoint.X - ptOnVC.X, endPoint.X - ptOnVC.X);
                }

            /// <summary>
            /// Calculates a local parabola with origin as parabola apex
            /// </summary>
            /// <param name="t"></param>
            /// <returns></returns>
            public DPoint3d GetLocalCoordinatesAtParameter(double t)
                {
                LinearPoint parabolaPoint = this.GetPointAtParameterOffset(t, 0.0);
                DPoint3d parabolaSummit = SummitPoint.Coordinates;
                // The result is relative to the summit, so the summit itself maps to (0,0).
                return (DPoint3d)(parabolaPoint.Coordinates - parabolaSummit);
                }

            /// <summary>
            /// Trim or extend the beginning of the parabola by projecting the specified point to the parabola to get the new vertical projection point
            /// </summary>
            /// <param name="extPoint">New vertical projection point to be used to extend or trim the parabola.</param>
            /// <returns></returns>
            public new LinearElement ExtendOrTrimBeginByPointByVerticalProjection(DPoint3d extPoint)
            {
                return ExtendOrTrimBeginByPointByVerticalProjection(extPoint, Base.__TOL__);
            }

            /// <summary>
            /// Trim or extend the end of the parabola by projecting the specified point to the parabola to get the new vertical projection point
            /// </summary>
            /// <param name="extPoint">New vertical projection point to be used to extend or trim the parabola.</param>
            /// <returns></returns>
            public new LinearElement ExtendOrTrimEndByPointByVerticalProjection(DPoint3d extPoint)
            {
                return ExtendOrTrimEndByPointByVerticalProjection(extPoint, Base.__TOL__);
            }


            /// <summary>
            /// Gets a point with the specified "slope".
            /// </summary>
            /// <param name="slope">A slope.</param>
            /// <returns>LinearPoint along this parabola with the given slope.</returns>
            public LinearPoint GetPointAtSlope(double slope)
            {
                // The slope is 2·c·dx, so dx = slope/(2c). For example, c = 0.001 and slope 0.02
                // give dx = 10.
                double base_x = 1.0 / (2.0 * Coefficient);
                DPoint3d apex = SummitPoint.Coordinates;
                double x = apex.X + base_x * slope;
                return GetPointAtX(x);
            }


            #endregion
            /// <summary>
            /// Visitor Pattern Accept
            /// </summary>
            /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
            public override void Accept (LinearElementVisitor visitor)
                {
                visitor.Visit (this);
                }
            }
    }
