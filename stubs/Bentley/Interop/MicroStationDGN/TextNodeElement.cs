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
    }
}
