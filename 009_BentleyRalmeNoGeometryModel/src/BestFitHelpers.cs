using System.Linq;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The class of best fit helper.
    /// </summary>
    public static class BestFitHelpers
        {
        /// <summary>
        /// Gets whether a <code>LinearElement</code> is a line string.
        /// </summary>
        /// <param name="linear"><code>LinearElement</code> to test.</param>
        /// <returns><code>True</code> if <code>linear</code> is a line string. Otherwise, returns <code>False</code>.</returns>
        public static bool IsLineString(this LinearElement linear)
            {
            // Starts true so that a complex with no curved sub-elements counts as a line string;
            // each branch below may clear it.
            bool ret = true;
            if (null != linear)
                {
                // Both casts are tried up front because a profile complex is tested separately
                // from a horizontal complex and has its own curve kinds.
                LinearComplex lc = linear as LinearComplex;
                ProfileComplex pc = linear as ProfileComplex;
                if (null != lc)
                    {
                    LinearElement[] subElements = lc.GetSubLinearElements();
                    // The loop keeps scanning after a curve is found; the result only moves from
                    // true to false, so order of sub-elements does not matter.
                    for (int i = 0; i < subElements.Length; i++)
                        {
                        // Any arc, spiral or B-spline sub-element disqualifies the whole complex.
                        // A complex with zero sub-elements stays true.
                        if (subElements[i] is CircularArc)
                            {
                            ret = false;
                            }
                        else
                            if (subElements[i] is Spiral)
                                {
                                ret = false;
                                }
                            else if (subElements[i] is BSpline)
                                {
                                ret = false;
                                }
                        }
                    }
                else if (null != pc)
                        {
                        // Profile complexes are judged only on vertical arcs and parabolas; any
                        // other sub-element kind leaves the result true.
                        LinearElement[] subElements = pc.GetSubProfileElements();
                        foreach (LinearElement subElement in subElements)
                            {
                            if (subElement is ProfileCircularArc)
                                {
                                ret = false;
                                }
                            else if (subElement is ProfileParabola)
                                {
                                ret = false;
                                }
                            }
                        }
                else if (linear is LineString)
                        {
                        ret = true;
                        }
                    else
                        {
                        // A single element that is neither a complex nor a line string, for
                        // example a lone arc, is not a line string.
                        ret = false;
                        }
                }
            else
                {
                // A null element is reported as not a line string rather than throwing.
                ret = false;
                }
            return ret;
            }

        /// <summary>
        /// Gets a <code>LinearPointCollection</code> from a <code>LinearElement</code>.
        /// </summary>
        /// <param name="linear"><code>LinearElement</code> to collect data.</param>
        /// <param name="linearStroke">Distance between points on a line.</param>
        /// <param name="curveStroke">Distance between points on a curve.</param>
        /// <returns><code>LinearPointCollection</code> stored composite data from a <code>linear</code>.</returns>
        internal static LinearPointCollection GetLinearPointCollection(this LinearElement linear, double linearStroke, double curveStroke)
            {
            // Strokes the whole element at a fixed length step first, which gives the base point
            // set for straight parts.
            LinearPointCollection ret = linear.StrokeByStep(linearStroke, StrokingByStepMethod.Increment);
            // A curve stroke of zero or less skips chord stroking, leaving only the length-step
            // points.
            if (curveStroke > 0)
                {
                // Chord stroking is fed the length-step result so curve points are added to it
                // rather than replacing it.
                ret = linear.StrokeByChord(curveStroke, ret);
                }
            return ret;
            }

        }
    }
