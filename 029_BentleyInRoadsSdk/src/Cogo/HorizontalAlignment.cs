/*
 * Forwards edits of a native horizontal alignment to native calls, passing UnmanagedPointer and,
 * for some calls, the project pointer. Error.CheckStandard turns each returned status code into an
 * exception. The collection and buffer properties build a new wrapper on every read around the
 * same native pointers, so two reads give distinct objects over one alignment.
 */
using Bentley.InRoads.Sdk.Common;


namespace Bentley.InRoads.Sdk.Cogo
{
    public unsafe partial class HorizontalAlignment : Alignment
    {
        public void SetInitialStationing(double startStation)
        {
            Error.CheckStandard(Module1.scadSDK_cogoSetInitialStationing(UnmanagedPointer, startStation));
        }

        public Common.HorizontalCurveType CurveType
        {
            set
            {
                // This property is write-only, and the enum reaches the native call as its
                // underlying integer value.
                Error.CheckStandard(Module1.scadSDK_cogoHorizontalAlignmentSetCurveType(UnmanagedPointer, (int)value));
            }
        }

        public VerticalAlignmentCollection VerticalAlignments
        {
            get
            {
                // The vertical and cant collections get the project pointer as well as this
                // alignment, while the event buffer and station equations get only the alignment
                // pointer.
                return new VerticalAlignmentCollection(UnmanagedProjectPointer, UnmanagedPointer);
            }
        }

        public HorizontalEventBuffer EventBuffer
        {
            get
            {
                return new HorizontalEventBuffer(UnmanagedPointer);
            }
        }

        public CantAlignmentCollection CantAlignments
        {
            get
            {
                return new CantAlignmentCollection(UnmanagedProjectPointer, UnmanagedPointer);
            }
        }

        public StationEquationCollection StationEquations
        {
            get
            {
                return new StationEquationCollection(UnmanagedPointer);
            }
        }

        /// <summary>
        /// The native transform takes both the project and the alignment pointer, and scaling is
        /// given only as xScale and zScale, with no separate y scale.
        /// </summary>
        public void Transform(double rotationAngle, double xTranslation, double yTranslation, double zTranslation, double xScale, double zScale)
        {
            // Errors from the native transform throw through CheckStandard.
            Error.CheckStandard(Module1.scadSDK_cogoTransformHorizontalAlignment(UnmanagedProjectPointer, UnmanagedPointer, rotationAngle, xTranslation, yTranslation, zTranslation, xScale, zScale));
        }

        // Fixes a stationing discontinuity in the alignment.
        public void FixDiscontinuities()
        {
            Error.CheckStandard(Module1.scadSDK_cogoFixDiscontinuities(UnmanagedPointer));
        }

        // reverse and swap the self control points for the PIs of the alignment. 
        public void Transpose()
        {
            Error.CheckStandard(Module1.scadSDK_cogoAlignmentTranspose(UnmanagedPointer));
        }
    }
}
