// Stand-in for the host's COM text node interface (Bentley.Interop.MicroStationDGN.TextNodeElement): lines numbered
// from 1 (the COM indexed property TextLine, reached as get_TextLine/set_TextLine).
namespace Bentley.Interop.MicroStationDGN
{
    public interface TextNodeElement : _Element
    {
        int TextLinesCount { get; }
        void AddTextLine(string Text);
        string get_TextLine(int Index);
        void set_TextLine(int Index, string Value);
        void DeleteAllTextLines();
        /// <summary>The node's native element descriptor (32-bit on this host's older API); the stand-in has none and throws.</summary>
        int MdlElementDescrP(bool Rewrite = false);
        /// <summary>The node's lines as text elements at the node's origin.</summary>
        ElementEnumerator GetSubElements();
        void Move(Point3d Offset);
        void RotateAboutZ(Point3d Pivot, double Radians);
    }
}
