/*
 * Forwards edits of a native vertical alignment to native calls, most through the inherited
 * UnmanagedPointer and the transform through the VerticalPointer field. The curve conversion
 * methods return the native int unchecked. The curve type setter, Transform and Transpose pass
 * their status to Error.CheckStandard.
 */
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    public unsafe partial class VerticalAlignment : Alignment
    {
        public VerticalEventBuffer EventBuffer
        {
            get
            {
                // A new buffer is built on each read around the same alignment pointer.
                return new VerticalEventBuffer(UnmanagedPointer);
            }
        }

        public Common.VerticalCurveType CurveType
        {
            set
            {
                Error.CheckStandard(Module1.scadSDK_cogoVerticalAlignmentSetCurveType(UnmanagedPointer, (int)value));
            }
        }

        public void Transform(double xTranslation, double yTranslation, double xScale, double yScale)
        {
            // Only x and y translation and scale are given, unlike the horizontal transform, which
            // also takes a rotation and z values.
            Error.CheckStandard(Module1.scadSDK_cogoTransformVerticalAlignment(VerticalPointer, xTranslation, yTranslation, xScale, yScale));
        }

        // reverse and swap the self control points for the PVIs of the alignment.
        public void Transpose()
        {
            Error.CheckStandard(Module1.scadSDK_cogoAlignmentTranspose(UnmanagedPointer));
        }

        // convert parabolic/circular curves in this vertical alignment to circular/parabolic curves.
        public int ChangeToParabolas()
        {
            return Module1.scadSDK_cogoVerticalAlignmentChangeToParabolas(UnmanagedPointer);
        }

        public int ChangeToCirculars()
        {
            return Module1.scadSDK_cogoVerticalAlignmentChangeToCirculars(UnmanagedPointer);
        }

        private ALGalign* VerticalPointer;
        private ALGalign* HorizontalPointer;
        private ALGproject* Project;
    }
}
