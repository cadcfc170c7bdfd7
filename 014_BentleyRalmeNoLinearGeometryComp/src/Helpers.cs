/*
 * Extends open linear elements outward at both ends, and passes a parallel-element check to native
 * code. ExtendElement picks a length for each end from the kind of element or of its first and
 * last components. It changes the end first and then the beginning of that result. Each end's
 * allow flag is false when that end's component is a spiral or B-spline.
 */
using System;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    public class Helpers
    {
        public static LinearElement ExtendElement(LinearElement originalElement)
        {
            // A null input gives null, and closed elements come back unchanged.
            if (null == originalElement)
                return null;

            var closedEl = originalElement as ILinearClosed;

            if (null != closedEl)
                return originalElement;
            
            // These lengths stay in use for any end that is not a circular arc.
            double extendAtTheBeginning = 1000000.0; // Very large distances
            double extendAtTheEnd = 1000000.0;

            CircularArc arcEl = originalElement as CircularArc;
            LinearComplex complexEl = originalElement as LinearComplex;

            var firstElComponent = originalElement;
            var lastElComponent = originalElement;

            if (null != arcEl)
            {
                extendAtTheBeginning = 0;
                // A lone arc grows at its end toward a full circle. For radius 10 and length 20,
                // the circumference is about 62.83, so the end extends about 42.83 and the start
                // by 0.
                double arcLen = arcEl.Radius * 360 * Math.PI / 180;
                extendAtTheEnd = arcLen - arcEl.Length;
            }
            else if (null != complexEl)
            {
                var components = complexEl.GetSubLinearElements();
                firstElComponent = components[0];
                lastElComponent = components[components.Length - 1];

                arcEl = firstElComponent as CircularArc;


                if (null != arcEl)
                {
                    // The first arc of a complex is extended backward only up to half a circle.
                    // For radius 10 and length 20 that is about 11.42, and it is clamped to 0 once
                    // the arc passes a half circle.
                    double arcLen = arcEl.Radius * 180 * Math.PI / 180;
                    extendAtTheBeginning = arcLen - arcEl.Length;

                    if (extendAtTheBeginning < 0)
                        extendAtTheBeginning = 0;
                }

                arcEl = lastElComponent as CircularArc;

                if (null != arcEl)
                {
                    // With a single arc component, the complex is handled like a lone arc: the
                    // beginning is reset to 0 and the end reaches toward a full circle.
                    if (1 == components.Length)
                    {
                        extendAtTheBeginning = 0;
                        double arcLen = arcEl.Radius * 360 * Math.PI / 180;
                        extendAtTheEnd = arcLen - arcEl.Length;
                    }
                    else
                    {
                        double arcLen = arcEl.Radius * 180 * Math.PI / 180;
                        extendAtTheEnd = arcLen - arcEl.Length;

                        if (extendAtTheEnd < 0)
                            extendAtTheEnd = 0;
                    }
                }
            }

            bool allowExtendOrTrim = null == lastElComponent as Spiral && null == lastElComponent as BSpline;
            var element = originalElement.ExtendOrTrimEnd(extendAtTheEnd, allowExtendOrTrim);

            allowExtendOrTrim = null == firstElComponent as Spiral && null == firstElComponent as BSpline;
            var extendEl = element.ExtendOrTrimBegin(extendAtTheBeginning, allowExtendOrTrim);

            return extendEl;
        }

        public static unsafe bool CheckForParallelElements(LinearElement firstElement, LinearElement secondElement, double tol)
        {
            // The native handles of both elements and the tolerance go straight to the native
            // check.
            return Module1.CheckForParallelElements(firstElement.GetNativeElement(), secondElement.GetNativeElement(), tol);
        }
    }
}
