using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Result of <see cref="LinearPointProjectionSequence"/>.
    /// IEnumerable object that yields points on this element projected perpendicular to another as pair of points.
    /// </summary>
    public partial class LinearPointProjectionBySegmentsResult
    {

        /// <summary>
        /// Holds one collection per segment on the base element. Entries may be null, and the
        /// enumerator skips those segments.
        /// </summary>
        private LinearPointCollection[] m_segPointsOnProjSArray;
        private LinearPointCollection[] m_segPointsOnPerpArray;
        private int m_numElPntArrays;

        /// <summary>
        /// This native flag array and m_isReverseArrayAP describe the same segments. The enumerator
        /// reads only the managed array.
        /// </summary>
        unsafe private bool* m_isReverseArray;
        private bool[] m_isReverseArrayAP;

        /// <summary>
        /// The array of linear point collections on the base element.
        /// </summary>
        /// <value>
        /// The array of linear point collections on the base element.
        /// </value>
        public LinearPointCollection[] SegmentPointsOnThisArray
        { get { return m_segPointsOnProjSArray; } }

        /// <summary>
        /// The array of linear point collections on the element that is perpendicularly projected on the base element.
        /// </summary>
        /// <value>
        /// The array of linear point collections on the element that is perpendicularly projected on the base element.
        /// </value>
        public LinearPointCollection[] SegmentPointsOnProjectedArray
        { get { return m_segPointsOnPerpArray; } }

        /// <summary>
        /// The order of elements in the SegmentPointsOnProjectedArray array - in the same order as the base element (false) - or in reverse order (true).
        /// </summary>
        /// <value>
        /// Array of flags indicating reverse order for the respective linear point collection in SegmentPointsOnProjectedArray.
        /// </value>
        public bool[] IsReverseArrayAP
        { get { return m_isReverseArrayAP; } }

        /// <summary>
        /// The order of elements in the SegmentPointsOnProjectedArray array - in the same order as the base element (false)
        /// - or in reverse order (true) - Unmanaged file.
        /// </summary>
        /// <value>
        /// Array of flags indicating reverse order for the respective linear point collection in SegmentPointsOnProjectedArray.
        /// </value>
        unsafe public bool* IsReverseArray
        { get { return m_isReverseArray; } }

        /// <summary>
        /// Returns an enumerator that yields, segment by segment, pairs of points
        /// (point on this element, corresponding point on the projected element).
        /// </summary>
        /// <returns>
        /// The IEnumerator.
        /// </returns>
        public IEnumerator GetCouplesEnum()
        {
            // Returns a new enumerator on each call, so separate enumerations do not share a
            // position.
            return new LinearPointProjectionSegmentEnumerator(this);
        }

        /// <summary>
        /// Enumerator for pair of points from seg arrays
        /// </summary>
        /// <seealso cref="System.Collections.IEnumerator" />
        private class LinearPointProjectionSegmentEnumerator : IEnumerator
        {
            LinearPointProjectionBySegmentsResult linearSegmentsResults;
            int iSegment;
            int location;

            /// <summary>
            /// Initializes a new instance of the <see cref="LinearPointProjectionSegmentEnumerator"/> class.
            /// </summary>
            /// <param name="linearPointProjectionbySegmentResult">The linear point projectionby segment result.</param>
            public LinearPointProjectionSegmentEnumerator(LinearPointProjectionBySegmentsResult linearPointProjectionbySegmentResult)
            {
                linearSegmentsResults = linearPointProjectionbySegmentResult;
                iSegment = 0;
                location = -1;
                // Moves past leading null segments so that the first MoveNext starts on a real
                // collection. If every entry is null, iSegment ends at Length and enumeration
                // yields nothing.
                if (iSegment < linearPointProjectionbySegmentResult.SegmentPointsOnThisArray.Length)
                {
                    while (linearSegmentsResults.SegmentPointsOnThisArray[iSegment] == null)
                    {
                        iSegment += 1;
                        if (iSegment >= linearSegmentsResults.SegmentPointsOnThisArray.Length)
                            break;
                    }
                }
            }

            /// <summary>
            /// Advances the enumerator to the next element of the collection.
            /// </summary>
            /// <returns>
            ///   <c>true</c> if the enumerator was successfully advanced to the next element; <c>false</c> if the enumerator has passed the end of the collection.
            /// </returns>
            public virtual bool MoveNext()
            {
                // Location starts at -1, so the first call lands on item 0 of the current segment.
                location += 1;

                // Once a segment is used up, enumeration moves to item 0 of the next non-null
                // segment. A segment with Count 0 is passed over the same way.
                if (this.linearSegmentsResults.SegmentPointsOnThisArray != null)
                    while (iSegment < this.linearSegmentsResults.SegmentPointsOnThisArray.Length
                        && location >= this.linearSegmentsResults.SegmentPointsOnThisArray[iSegment].Count)
                    {
                        location = 0;
                        iSegment += 1;
                        if (iSegment < this.linearSegmentsResults.SegmentPointsOnThisArray.Length)
                        {
                            while (linearSegmentsResults.SegmentPointsOnThisArray[iSegment] == null)
                            {
                                iSegment += 1;
                                if (iSegment >= linearSegmentsResults.SegmentPointsOnThisArray.Length)
                                    break;
                            }
                        }
                    }
                // Enumeration stops when either array runs out of segments. For example, with 3
                // segments on this element and 2 on the projected one, only the first 2 segments
                // are enumerated.
                return (iSegment < this.linearSegmentsResults.SegmentPointsOnThisArray.Length) && (iSegment < this.linearSegmentsResults.SegmentPointsOnProjectedArray.Length);
            }

            /// <summary>
            /// Gets the element in the collection at the current position of the enumerator.
            /// Current is valid only when called after the first <see cref="M:System.Collections.IEnumerator.MoveNext" /> in an enumeration 
            /// and before a call to <see cref="M:System.Collections.IEnumerator.Reset" />.
            /// </summary>
            /// <value>
            /// The current.
            /// </value>
            /// <exception cref="System.InvalidOperationException">The enumerator is either before the first element or after the last element</exception>
            /// <returns>
            /// The element in the collection at the current position of the enumerator.
            /// </returns>
            public virtual Object Current
            {
                get
                {
                    // Every bound is checked again here, so reading Current before MoveNext or
                    // after the end throws instead of indexing out of range.
                    if ((location >= 0) && (iSegment >= 0))
                    {
                        if ((iSegment < this.linearSegmentsResults.SegmentPointsOnThisArray.Length)
                        && (location < this.linearSegmentsResults.SegmentPointsOnThisArray[iSegment].Count))
                        {
                            if ((iSegment < this.linearSegmentsResults.SegmentPointsOnProjectedArray.Length) && (location < this.linearSegmentsResults.SegmentPointsOnProjectedArray[iSegment].Count))
                            {

                                LinearPoint first = this.linearSegmentsResults.SegmentPointsOnThisArray[this.iSegment].Item(location);
                                LinearPoint second;
                                // For a reversed segment the projected side is read from its end.
                                // For example, with Count 5, location 0 pairs with item 4 and
                                // location 4 with item 0.
                                if (linearSegmentsResults.IsReverseArrayAP[iSegment])
                                    second = (this.linearSegmentsResults.SegmentPointsOnProjectedArray[this.iSegment]).Item(this.linearSegmentsResults.SegmentPointsOnProjectedArray[iSegment].Count - location - 1);
                                else
                                    second = (this.linearSegmentsResults.SegmentPointsOnProjectedArray[this.iSegment]).Item(location);

                                return new Tuple<LinearPoint, LinearPoint>(first, second);
                            }
                        }
                    }
                    throw new System.InvalidOperationException("The enumerator is either before the first element or after the last element");
                }
            }


            /// <summary>
            /// Sets the enumerator to its initial position, which is before the first element in the collection.
            /// </summary>
            public virtual void Reset()
            {
                // Reset does not skip leading null segments the way the constructor does. The next
                // MoveNext then reads Count on entry 0 without that skip.
                location = -1;
                iSegment = 0;
            }
        }

    }  // END of class
}
