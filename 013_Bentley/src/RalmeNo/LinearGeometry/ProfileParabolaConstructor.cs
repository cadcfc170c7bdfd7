using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// A factory class that creates <see cref="ProfileParabola"/> objects closely matching with VBA CRV Collection methods:
    /// </summary>
    public partial class ProfileParabolaConstructor
    {
        /// <summary>
        /// point and tangent at that point.
        /// </summary>
        public class PointAndGrade
        {
            /// <summary>
            /// The point
            /// </summary>
            public DPoint2d Point;

            /// <summary>
            /// The grade at the point
            /// </summary>
            public double Grade;
        }

        /// <summary>
        /// summit and tangent point.
        /// </summary>
        public class SummitAndTangentPoint
        {
            /// <summary>
            /// The summit
            /// </summary>
            public DPoint2d Summit;

            /// <summary>
            /// The tangent point
            /// </summary>
            public DPoint2d TangentPoint;
        }

        /// <summary>
        /// Create a reverse parabolic transition by two parabolas.
        /// </summary>
        /// <param name="elmt1">The elmt1.</param>
        /// <param name="startPoint">The start point.</param>
        /// <param name="elmt2">The elmt2.</param>
        /// <param name="endPoint">The end point.</param>
        /// <param name="vcRatio">The vc ratio.</param>
        /// <param name="tol">The tol.</param>
        /// <returns>The two parabolas of the transition, or null if the transition cannot be computed.</returns>
        public static ProfileParabola[] CreateParabolicReverseTransition(ProfileElement elmt1, DPoint3d startPoint, ProfileElement elmt2, DPoint3d endPoint, double vcRatio, double tol)
        {
            ProfileParabola[] retprfl1;
            ProfileParabola[] retprfl2;
            double shim;
            int result;


            ProfileParabola[] retVal = new ProfileParabola[2];
            retprfl1 = null;
            retprfl2 = null;

            // The span is signed. A negative value means the end point lies at a smaller X than
            // the start, and the branches below mirror the handling for that case.
            double totalDifference = endPoint.X - startPoint.X;
            // A span shorter than tol leaves no room for a transition, so the method returns null.
            if (Math.Abs(totalDifference) < tol)
            {
                return null;
            }

            result = 0;
            int numIter = 0;
            DPoint3d extendPnt;
            double lengthLeft;

            // The grade of the chord from start to end is the first guess for the grade at the
            // shared point. Each iteration then corrects it.
            double VPIGrade = new ProfileLine(startPoint, endPoint).Slope;

            double startAnyS = elmt1.GetSlopeAtX(startPoint.X);

            double endAnyS = elmt2.GetSlopeAtX(endPoint.X);

            if (Math.Abs(1) > tol)
            {
                do
                {
                    if (numIter >= 50)
                    {
                        break;
                    }

                    // The equivalent K is the span divided by the combined grade change weighted
                    // by vcRatio. For example, with span 100, start grade 0.02, end grade -0.02,
                    // vcRatio 1 and a chord grade of 0, the value is 100 / 0 and is undefined.
                    // Equal grade changes on both sides are needed for a finite value.
                    double equivK2 = totalDifference / ((startAnyS * vcRatio) + endAnyS - (vcRatio + 1) * VPIGrade);

                    // The first parabola's length is vcRatio times the equivalent K.
                    double shorterLength = equivK2 * vcRatio;
                    // The shim is the grade difference times the length. The trims below use its
                    // absolute value as the parameter offset.
                    shim = (startAnyS - VPIGrade) * shorterLength;
                    double seccantslp = ((-1) / (shorterLength * 2));
                    double r = startAnyS / (seccantslp * 2);


                    double newplX = startPoint.X - r;
                    double newplY = startPoint.Y - r * seccantslp * r;
                    // store second point in format expected by function
                    DPoint3d secndpnt = new DPoint3d(newplX, newplY);
                    DPoint3d newpnt = secndpnt;

                    double diff = BCMath.Distance2d(startPoint.X, startPoint.Y, newpnt.X, newpnt.Y);


                    // When the computed point coincides with the start within tol, the overload
                    // that takes the signed length is used. Otherwise the shim-only overload is
                    // used.
                    if (BCMath.DoublesNearEqual(diff, 0, tol))
                    {
                        retprfl1 = CreateTangentParabola(elmt1, newpnt, -shorterLength, shim);
                    }
                    else
                    {
                        retprfl1 = new ProfileParabola[1];
                        retprfl1[0] = CreateTangentParabola(elmt1, newpnt, shim);
                    }


                    if (retprfl1 == null || retprfl1.Length == 0 || retprfl1[0] == null)
                    {
                        return null;
                    }

                    // always try to project to the start point
                    DPoint3d pnttocheck = DPoint3d.Zero;
                    // The end of the first parabola that faces the second one is the join point:
                    // the end for increasing X and the start for decreasing X.
                    if (totalDifference > 0)
                    {
                        pnttocheck = retprfl1[0].EndPoint.Coordinates;

                        // If the join point sits within 0.1 in X of the start, the parabola is
                        // shifted by the shim at both ends so the join moves away from the start.
                        if (Math.Abs(pnttocheck.X - startPoint.X) < 1.0e-1)
                        {
                            retprfl1[0] = retprfl1[0].ExtendOrTrimEndByParameter(Math.Abs(shim)) as ProfileParabola;
                            retprfl1[0] = retprfl1[0].ExtendOrTrimBeginByParameter(-Math.Abs(shim)) as ProfileParabola;
                            pnttocheck = retprfl1[0].EndPoint.Coordinates;
                        }
                    }
                    else
                    {
                        pnttocheck = retprfl1[0].StartPoint.Coordinates;

                        if (Math.Abs(pnttocheck.X - startPoint.X) < 1.0e-1)
                        {
                            retprfl1[0] = retprfl1[0].ExtendOrTrimBeginByParameter(Math.Abs(shim)) as ProfileParabola;
                            retprfl1[0] = retprfl1[0].ExtendOrTrimEndByParameter(-Math.Abs(shim)) as ProfileParabola;
                            pnttocheck = retprfl1[0].StartPoint.Coordinates;
                        }
                    }

                    // A 1000-unit line at the current chord grade through the join point acts as
                    // the left element for fitting the second parabola.
                    retprfl2 = CreateTangentParabolaTwoElementsByRadius(new ProfileLine(pnttocheck, VPIGrade, 1000), elmt2, equivK2);
                    int count = retprfl2.Length;
                    if (count == 0)
                    {
                        return null;
                    }

                    // With two candidates, result is set to 1 only when candidate 1's end is
                    // nearer in X. The value is reset to 0 at each iteration.
                    result = 0;
                    if (count == 2)
                    {
                        // CreateTangentParabolaTwoElementsByRadius may return 2 results;
                        // pick the one ending closer to the check point.
                        DPoint3d point0 = retprfl2[1].EndPoint.Coordinates;
                        DPoint3d point1 = retprfl2[0].EndPoint.Coordinates;

                        double dist1 = Math.Abs(point0.X - pnttocheck.X);
                        double dist2 = Math.Abs(point1.X - pnttocheck.X);

                        if (dist1 < dist2)
                        {
                            result = 1;
                        }
                    }

                    DPoint3d endPt = retprfl2[result].EndPoint.Coordinates;

                    extendPnt = endPt;

                    // Half of the remaining X gap is converted into a grade correction. For
                    // example, a gap of 4 with equivalent K 20 raises the grade by 2 / 20 = 0.1.
                    lengthLeft = (endPoint.X - extendPnt.X) * 0.5;

                    if (totalDifference < 0)
                    {
                        DPoint3d endPt0 = retprfl2[result].StartPoint.Coordinates;

                        lengthLeft = (endPoint.X - endPt0.X) * 0.5;
                    }

                    VPIGrade = lengthLeft / equivK2 + VPIGrade;
                    // The loop runs at most 50 times and stops once the remaining half-gap is
                    // within tol.
                    ++numIter;

                }
                while (Math.Abs(lengthLeft) > tol);

                // Reaching 50 iterations is treated as non-convergence, so the method returns
                // null.
                if (numIter == 50)
                {
                    return null;
                }
            }

            // The two parabolas are returned in increasing X order, which depends on the sign of
            // the span.
            if (totalDifference > 0)
            {
                retVal[0] = retprfl1[0];
                retVal[1] = retprfl2[result];
            }
            else
            {
                retVal[0] = retprfl2[result];
                retVal[1] = retprfl1[0];
            }
            return retVal;
        }
    }
}
