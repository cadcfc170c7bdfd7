/*
 * Finds where a crossing line meets a line, arc, line string or complex chain and keeps the first
 * intersection found. The constructor stores the inputs and then runs SetPoint, which picks a
 * helper by element kind. Each helper writes the points it finds into InterceptPoints. For a
 * complex chain, the sub-elements are tried one at a time. Callers read Found to tell a real
 * intersection from the fallback point they passed in.
 */
using Bentley.Interop.MicroStationDGN;
using System.Linq;

namespace PavementMarkingTool
{
    internal class Intercept
    {
        /// <summary>
        /// Starts as the point given to the constructor and is replaced by the first intersection
        /// only when one exists.
        /// </summary>
        public Bentley.Interop.MicroStationDGN.Point3d Point { set; get; }

        public bool Found { set; get; }

        private mainuserform.ElementType ElementType { set; get; }

        private Bentley.Interop.MicroStationDGN.Point3d[] InterceptPoints { set; get; }

        private Bentley.Interop.MicroStationDGN.Element Element { set; get; }

        private Bentley.Interop.MicroStationDGN.LineElement CrossLine { set; get; }

        private Bentley.Interop.MicroStationDGN.Element InterceptElement { set; get; }

        /// <summary>
        /// Points InterceptElement at each sub-element in turn and reuses the single-element
        /// helpers. It stops at the first sub-element with at least one intersection, so earlier
        /// segments of the chain take priority. Sub-elements that are not lines, arcs or complex
        /// strings are skipped without changing InterceptPoints.
        /// </summary>
        private void SetInterceptPointFromLineComplex()
        {
            var elementEnumerator = Element.AsComplexElement().GetSubElements();

            elementEnumerator.Reset();
            while (elementEnumerator.MoveNext())
            {
                var el = (Element)elementEnumerator.Current;
                InterceptElement = el;
                if (el.IsLineElement())
                {
                    SetInterceptPointFromLine();
                    if (InterceptPoints.Count() > 0)
                    {
                        break;
                    }
                }
                else if (el.IsArcElement())
                {
                    SetInterceptPointFromLineArc();
                    if (InterceptPoints.Count() > 0)
                    {
                        break;
                    }
                }
                else if (el.IsComplexStringElement())
                {
                    SetInterceptPointFromLineString();
                    if (InterceptPoints.Count() > 0)
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Like the line and line-string helpers, it differs only in the typed view of
        /// InterceptElement it asks for. It overwrites InterceptPoints with that element's
        /// intersections with CrossLine, using an identity matrix.
        /// </summary>
        private void SetInterceptPointFromLineArc()
        {
            var elem = InterceptElement.AsArcElement();
            var el = CrossLine;
            var inv = Program.microstation.Matrix3dIdentity();
            InterceptPoints = elem.GetIntersectionPoints(el, ref inv);
        }

        private void SetInterceptPointFromLineString()
        {
            var elem = InterceptElement.AsComplexStringElement();
            var el = CrossLine;
            var inv = Program.microstation.Matrix3dIdentity();
            InterceptPoints = elem.GetIntersectionPoints(el, ref inv);
        }

        private void SetInterceptPointFromLine()
        {
            var elem = InterceptElement.AsLineElement();
            var el = CrossLine;
            var inv = Program.microstation.Matrix3dIdentity();
            InterceptPoints = elem.GetIntersectionPoints(el, ref inv);
        }

        private void SetPoint()
        {
            // Cleared first, so an element type that matches no branch, or a chain with no
            // supported sub-element, leaves it null. In that case the method returns early with
            // Found still false and Point unchanged.
            InterceptPoints = null;

            if (ElementType == mainuserform.ElementType.line)
            {
                SetInterceptPointFromLine();
            }
            else if (ElementType == mainuserform.ElementType.arc)
            {
                SetInterceptPointFromLineArc();
            }
            else if (ElementType == mainuserform.ElementType.linestring)
            {
                SetInterceptPointFromLineString();
            }
            else if (ElementType == mainuserform.ElementType.linecomplex)
            {
                SetInterceptPointFromLineComplex();
            }

            //If no intercept is found, then nothing is done.
            if (InterceptPoints == null)
            {
                return;
            }

            // Only the first returned point is kept; if the cross line meets an arc twice, the
            // second point is dropped.
            if (InterceptPoints.Count() > 0)
            {
                Found = true;
                Point = InterceptPoints[0];
            }
        }

        public Intercept(Element element, LineElement crossLine, Point3d point, mainuserform.ElementType elementType)
        {
            Element = element;
            CrossLine = crossLine;
            Point = point;
            ElementType = elementType;
            Found = false;

            // For chains, InterceptElement is assigned per sub-element during the search. For
            // every other kind it must be set here, before SetPoint, because the helpers read it.
            if (elementType != mainuserform.ElementType.linecomplex)
            {
                InterceptElement = Element;
            }

            SetPoint();
        }
    }
}
