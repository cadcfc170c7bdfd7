using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// The AlignmentElement class implements a horizontal or vertical alignment element,
    /// like a Line or a Circle.  This class is the base class for all types of
    /// alignment elements.  This is how the raw data is stored and used to draw each
    /// element.  There should be no gap (tolerance) between each geometry element.
    /// </summary>
    public class AlignmentElement
    {
        unsafe private ALGele* ElementPointer;

        /// <summary>
        /// Call to create an alignment element from the given unmanaged element pointer, creates and returns a dotnet object, the SDK element, based on the type of the element passed in.
        /// </summary>
        internal unsafe static AlignmentElement Create(ALGele* pointer, ALGalign* alignment)
        {
            // The engine reports the element kind as a single flag value, and each case below maps
            // one flag to its wrapper class.
            int elementType=
                CsMcdSSSDK.scadSDK_cogoElementType(pointer);
            switch(elementType)
            {
                // Flags 64 and 128 both become a HorizontalEventPoint.
                case 64:
                case 128:
                    {
                        return new HorizontalEventPoint(pointer);
                    }
                case 256:
                    {
                        return new VerticalEventPoint(pointer);
                    }
                case 512:
                    {
                        return new CogoPoint(pointer);
                    }
                case 1:
                    {
                        return new HorizontalLine(pointer);
                    }
                case 2:
                    {
                        // Only circles also receive the owning alignment pointer.
                        return new HorizontalCircle(pointer,alignment);
                    }
                case 4:
                    {
                        return new HorizontalSpiral(pointer);
                    }
                case 8:
                    {
                        return new VerticalLine(pointer);
                    }
                case 16:
                    {
                        return new VerticalCircle(pointer);
                    }
                case 32:
                    {
                        return new VerticalParabola(pointer);
                    }
                case 8388608:
                    {
                        return new VerticalSpiral(pointer);
                    }
                case 8192:
                    {
                        return new Cant(pointer);
                    }
                case 33554432:
                    {
                        return new HorizontalRegressionPoint(pointer);
                    }
                case 67108864:
                    {
                        return new VerticalRegressionPoint(pointer);
                    }
                case 1024:
                    {
                        return new StationEquation(pointer);
                    }
                // An unknown flag yields null rather than an exception, so callers walking an
                // alignment can get null elements.
                default:
                    {
                        return null;
                    }
            }
        }

        /// <summary>
        /// The wrapper holds the engine's pointer and does not own it; deleting the element in the
        /// engine leaves this pointer dangling.
        /// </summary>
        internal unsafe ALGele* UnmanagedPointer {get{return ElementPointer;}}

        protected unsafe AlignmentElement(ALGele* pointer)
        {
            this.ElementPointer=pointer;
        }
    }
}
