/*
 * Defines thin wrappers: five AlignmentElement subclasses that only pass their element pointer to
 * the base constructor, and VerticalPoint, which holds a vertical point pointer and is not an
 * AlignmentElement.
 */
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    public class HorizontalEventPoint : AlignmentElement
    {
        unsafe internal HorizontalEventPoint(ALGele* pointer)
            : base(pointer)
        { }
    }
    public class HorizontalRegressionPoint : AlignmentElement
    {
        unsafe internal HorizontalRegressionPoint(ALGele* pointer)
            : base(pointer)
        { }

        /// <summary>
        /// Fixity values are given explicitly as 0, 1 and 2; the vertical counterpart uses the same
        /// numbering.
        /// </summary>
        public enum HorizontalFixityEnum
        {
            Fixed = 0,
            Normal = 1,
            Excluded = 2,
        }
    }
    public class StationEquation : AlignmentElement
    {
        unsafe internal StationEquation(ALGele* pointer)
            : base(pointer)
        { }
    }
    public class VerticalEventPoint : AlignmentElement
    {
        unsafe internal VerticalEventPoint(ALGele* pointer)
            : base(pointer)
        { }
    }
    public class VerticalRegressionPoint : AlignmentElement
    {
        unsafe internal VerticalRegressionPoint(ALGele* pointer)
            : base(pointer)
        { }
        public enum VerticalFixityEnum
        {
            Fixed = 0,
            Normal = 1,
            Excluded = 2,
        }
    }

    /// <summary>
    /// Unlike the classes above it derives only from object, so AlignmentElement.Create never
    /// returns it.
    /// </summary>
    public class VerticalPoint
    {
        unsafe private ALGvpnt* Pointer;

        unsafe internal VerticalPoint(ALGvpnt* pointer)
        {
            this.Pointer = pointer;
        }

        internal unsafe ALGvpnt* UnmanagedPointer { get { return Pointer; } }
    }
}
