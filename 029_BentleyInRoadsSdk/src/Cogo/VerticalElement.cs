using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// The VerticalElement class implements a vertical alignment element.
    /// This is how the raw data is stored and used to draw each element, 
    /// there should be no gap or overlap between each element.
    /// </summary>
    public class VerticalElement : AlignmentElement
    {
        /// <summary>
        /// Only the four vertical curve flags map here; any other flag, including vertical event
        /// points, gives null.
        /// </summary>
        internal new unsafe static VerticalElement Create(ALGele* pointer)
        {
            int elementType=CsMcdSSSDK.scadSDK_cogoElementType(pointer);
            switch(elementType)
            {
                // Flag 8, 16, 32 and 8388608 must match the same flags in AlignmentElement.Create.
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
                default:
                    {
                        return null;
                    }
            }
        }

        internal unsafe VerticalElement(ALGele* pointer) : base(pointer) { }
    }

    /// <summary>
    /// The VerticalCircle class implements a vertical alignment element.  There should be no gap
    /// between each element.
    /// </summary>
    public partial class VerticalCircle : VerticalElement
    {
        /// <summary>
        /// Sag and crest are read as separate engine queries; a status other than 0 or 1 raises.
        /// </summary>
        public unsafe bool IsSagCurve{get{return Error.CheckBool(CsMcdSSSDK.scadSDK_cogoVerticalGetIsSag(UnmanagedPointer));}}
        public unsafe bool IsCrestCurve{get{return Error.CheckBool(CsMcdSSSDK.scadSDK_cogoVerticalGetIsCrest(UnmanagedPointer));}}
    }

    /// <summary>
    /// The VerticalParabola class implements a Parabolic curve.
    /// </summary>
    public partial class VerticalParabola : VerticalElement
    {
        public unsafe bool IsSagCurve{get{return Error.CheckBool(CsMcdSSSDK.scadSDK_cogoVerticalGetIsSag(UnmanagedPointer));}}
        public unsafe bool IsCrestCurve{get{return Error.CheckBool(CsMcdSSSDK.scadSDK_cogoVerticalGetIsCrest(UnmanagedPointer));}}
        public unsafe bool IsSymetricalCurve
        {
            get
            {
                // A zero result from the unsymmetrical query means the curve is symmetrical, so
                // the flag is inverted before CheckBool.
                bool isUnsymetrical=
                    0==CsMcdSSSDK.scadSDK_cogoVerticalGetIsUnsymetrical(UnmanagedPointer);

                // Only 0 or 1 reach CheckBool here, so this never throws; an engine error code
                // reads as unsymmetrical false.
                return Error.CheckBool(
                    isUnsymetrical==true?1:0);
            }
        }

        /// <summary>
        /// Unlike the symmetrical check, this passes the engine status straight through, so error
        /// codes raise.
        /// </summary>
        public unsafe bool IsUnsymetricalCurve{get{return Error.CheckBool(CsMcdSSSDK.scadSDK_cogoVerticalGetIsUnsymetrical(UnmanagedPointer));}}
    }
}
