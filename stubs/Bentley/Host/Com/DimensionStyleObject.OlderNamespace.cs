// Stand-in for the host's COM dimension style: its text position and annotation scale, kept on the style object (the
// active settings keep the object made active).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionStyleObject
    {
        public MsdDimPlacementTextPosition TextPosition { get; set; }

        public double AnnotationScale { get; set; } = 1;
    }
}
