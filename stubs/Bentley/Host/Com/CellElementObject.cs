// Stand-in for the host's COM cell element (Bentley.Interop.MicroStationDGN.CellElement): a placed cell (Cells).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class CellElementObject : ElementObject, CellElement
    {
        internal CellElementObject(ElementData data) : base(data) { }

        public int DrawToEnhancedMetafile(int Width, int Height, bool DrawBackGround)
        {
            throw new System.NotSupportedException("The stand-in host draws no pictures");
        }
    }
}
