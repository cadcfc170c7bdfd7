using System;
using System.Collections;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Common;
using Bentley.ECObjects.Utils;
using BCLinearComplex = Bentley.Cif.LinearGeometry.IBcLinearComplex;


namespace Bentley.RalmeNo.LinearGeometry
{
    using Bentley.Logging;
    using BCUtil = Bentley.Cif.LinearGeometry.BCUtil;
    using BCCifGeometry = Bentley.Cif.Common.BcCifGeometry;

    /// <summary>
    /// Object representing a complex element. 
    /// </summary>
    public partial class LinearComplex : LinearElement, IReversible, IEnumerable, ILinearComplex
    {
        protected unsafe BCLinearComplex* GetUnmanaged()
        {
            var val = Module1.rl(getBcLinearEl());
            GC.KeepAlive(this);
            return val;
        }

        /// <summary>
        /// Internal so that complexes are only made through the factory functions or by the native
        /// wrapping.
        /// </summary>
        internal LinearComplex()
        { 
        }

        #region Factory functions

        /// <summary>
        /// Create complex obtained by chaining sequence of specified components. If the caller can
        /// guarantee it, then components must have valid start and end positions and start
        /// and end tangents, meaning that the complex is continuous.
        /// </summary>
        /// <param name="components">The components to chain (but they are not owned by the complex).</param>
        /// <param name="checkConnection">If true, connection rules must be enforced.</param>
        /// <param name="allowGap">False, no gaps are allowed between connected elements. True, gaps are allowed between connected elements.</param>
        /// <param name="tolerance">Tolerance distance</param>
        /// <returns> A linear complex that has been created. </returns>
        public static LinearComplex Create1(LinearElement[] components, [MarshalAs(UnmanagedType.U1)] bool checkConnection, [MarshalAs(UnmanagedType.U1)] bool allowGap, double tolerance)
        {
            // The complex does not own the components, so their lifetime remains the caller's job.
            return CreateByComponents(components, checkConnection, allowGap, tolerance);
        }
        
        private LinearElement[] SubLinearElements
        {
            // A new array is fetched on every read, so cache it in a local when using it in a
            // loop.
            get{ return GetSubLinearElements(); }
        }

        #endregion

        #region IEnumerable implementation

        /// <summary>
        /// Method to retrieve a enumerator in order to iterate over a collection of sub linear elements.
        /// </summary>
        /// <returns>The enumerator.</returns>
        public virtual IEnumerator GetEnumerator()
        {
            // Enumerates a snapshot array, so changes made to the complex afterwards are not seen
            // by an enumerator already in use.
            return GetSubLinearElements().GetEnumerator();
        }

        #endregion

        #region ILinearElementAcceptor

        /// <summary>
        /// Accepts a <c>LinearElementVisitor</c> and handles linear element specific functionality. In
        /// this case the method calls the Visit method specific for this type.
        /// </summary>
        /// <param name="visitor">Instance of a <c>LinearElementVisitor</c> that handles the visitor
        /// pattern over <c>LinearElement</c>.</param>
        public override void Accept(LinearElementVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion

        /// <summary>
        /// Method to get a partial <c>LinearElement</c> offset. If the this instance is a complex, the offset will have the standard procedure.
        /// However if is an element the so method will call the class method <c>LinearComplex.GetParallel</c>.
        /// </summary>
        /// <param name="offset">The offset (positive = right, negative = left).</param>
        /// <param name="spiralized">Flag to indicate what to do in spiral case.</param>
        /// <param name="startDist">The start distance.</param>
        /// <param name="endDist">The end distance.</param>
        /// <returns>The offset element, or null if the partial element could not be obtained.</returns>
        public LinearElement GetOffsetElement(double offset, [MarshalAs(UnmanagedType.U1)] bool spiralized, double startDist, double endDist)
        {
            // Cutting out the piece comes first; if the piece cannot be obtained, the result is
            // null and no offset is tried.
            var partialOffsetResult = GetPartialByDistances(startDist, endDist);
            if (partialOffsetResult != null)
            {
                // Only a complex has the spiralized overload. A single element is offset without
                // it, so the spiralized flag is ignored in that case.
                var complex = partialOffsetResult as LinearComplex;
                if (complex != null)
                    return complex.GetOffsetElement(offset, spiralized, Base.__TOL__);
                else
                    return partialOffsetResult.GetOffsetElement(offset);
            }
            return null;
        }


        /// <summary>
        /// Method to get complex <c>LinearElement</c> offset.
        /// </summary>
        /// <param name="offset">The offset (positive = right, negative = left).</param>
        /// <param name="spiralized">Flag to indicate what to do in spiral case.</param>
        /// <returns>The offset element.</returns>
        public LinearElement GetOffsetElement(double offset, [MarshalAs(UnmanagedType.U1)] bool spiralized)
        {
            // Uses Base.__TOL__ as the tolerance.
            return GetOffsetElement(offset, spiralized, Base.__TOL__);
        }

        /// <summary>
        /// Determines whether this complex is a ByPIConvertible.
        /// </summary>
        /// <returns>True if this instance is a ByPIConvertible; otherwise, false.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool IsByPIConvertible()
        {
            // go through the sub-items in the complex
            LinearElement secondLast = null;
            // Fetched once before the loop because each call builds a new array.
            LinearElement[] subElements = GetSubLinearElements();
            for (int subelIndex = 0; subelIndex < subElements.Length; ++subelIndex)
            {
                var currLast = subElements[subelIndex];
                if (secondLast != null)
                {
                    // If the curvature intersects between the elements, this complex is not by PI convertible. 
                    // Or if both elements are spirals.
                    if ((currLast.StartPoint.Curvature.Value * secondLast.EndPoint.Curvature.Value < 0) ||
                        (secondLast as Spiral != null && currLast as Spiral != null))
                        return false;
                }
                // Holds the element before the current one, so only adjacent pairs are checked.
                // Empty and single-element complexes count as convertible.
                secondLast = currLast;
            }
            return true;
        }

        /// <summary>
        /// Returns a value telling if there is a gap between a linear element end point end and the start point of next element or not. And if there is a jump.
        /// </summary>
        /// <returns>True if there is a gap between two consecutive elements.</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool HasGaps()
        {
            // forall (direct sub elements)
            LinearElement[] childElements = GetSubLinearElements();
            // note: there's no gap if there are less than 2 elements
            for (int subelIndex = 0; subelIndex < childElements.Length - 1; ++subelIndex)
            {
                DPoint3d currEndPoint = childElements[subelIndex].EndPoint.Coordinates;
                // Despite its name, this is simply the index of the next element.
                int nextButOneIndex = subelIndex + 1;
                DPoint3d nextStartPoint = childElements[nextButOneIndex].StartPoint.Coordinates;

                // Joints are compared in X and Y only within POINT_TOLERANCE, so a jump in
                // elevation alone is not a gap.
                if (!ComparisonHelpers.PointsNearEqual(currEndPoint, nextStartPoint))
                {
                    return true;
                }
            }
            return false;
        }

        #region Stroking

        /// <summary>
        /// Method for a representing stroking of a linear element with a list of points.
        /// </summary>
        /// <param name="pointSelection">Option that decides which points are selected.</param>
        /// <param name="linearStroking">Stroking tolerance for linear parts.</param>
        /// <param name="curveStroking">Stroking tolerance for curved parts.</param>
        /// <param name="centroidStroking">Stroking tolerance used for the centroid.</param>
        /// <param name="duplicatedPointsTolerance">Tolerance under which points are treated as duplicates.</param>
        /// <returns>The collection with the points.</returns>
        public override LinearPointCollection GetLinearPointCollectionBySelection(PointSelectionOption pointSelection, double linearStroking, double curveStroking, double centroidStroking,
            double duplicatedPointsTolerance)
        {
            // The base stroking runs first; duplicate removal is done only afterwards, and only
            // when a BSpline is present.
            var pointCollection = base.GetLinearPointCollectionBySelection(pointSelection, linearStroking, curveStroking, centroidStroking, duplicatedPointsTolerance);
            if (pointCollection != null)
            {
                // Nested elements are searched too, so a BSpline found at any depth turns on
                // duplicate removal.
                var children = GetNestedSubLinearElements();
                var count = children.Length;
                for (var i = 0; i < count; i++)
                {
                    // One BSpline is enough, so the loop stops at the first one it finds.
                    if ((children[i] as BSpline) != null)
                    {
                        pointCollection.RemoveDuplicates(duplicatedPointsTolerance);
                        return pointCollection;
                    }
                }
            }
            return pointCollection;

        }
        #endregion
    }
}
