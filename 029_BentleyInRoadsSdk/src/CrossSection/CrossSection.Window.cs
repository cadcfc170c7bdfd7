namespace Bentley.InRoads.Sdk.CrossSection
{
    public partial class CrossSection
    {
        /// <summary>
        /// Where the engine drew the section: its window's lower left corner in the drawing (master units), the
        /// offsets and elevations at its sides and the vertical scale it was drawn with.
        /// </summary>
        public unsafe void GetWindow(out double originX, out double originY, out double leftOffset, out double rightOffset,
            out double bottomElevation, out double topElevation, out double verticalScale)
        {
            double* window = stackalloc double[7];
            Bentley.InRoads.Sdk.Common.Error.Throw(Module1.scadSDK_xsectionGetWindow(SetIndex, SectionIndex, window));
            originX = window[0];
            originY = window[1];
            leftOffset = window[2];
            rightOffset = window[3];
            bottomElevation = window[4];
            topElevation = window[5];
            verticalScale = window[6];
        }
    }
}
