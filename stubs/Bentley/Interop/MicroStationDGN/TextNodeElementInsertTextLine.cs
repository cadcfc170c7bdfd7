// Stand-in for the host's COM text node method InsertTextLine (Bentley.Interop.MicroStationDGN.TextNodeElement): a line
// put before the line of that number (1 for the first; past the last, at the end), through the node's other members.
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public static class TextNodeElementInsertTextLine
    {
        public static void InsertTextLine(this TextNodeElement node, int Index, string Text)
        {
            List<string> lines = new List<string>();
            for (int i = 1; i <= node.TextLinesCount; i++)
                lines.Add(node.get_TextLine(i));
            lines.Insert(System.Math.Max(0, System.Math.Min(Index - 1, lines.Count)), Text);
            node.DeleteAllTextLines();
            foreach (string line in lines)
                node.AddTextLine(line);
        }
    }
}
