// Stand-in for the host's text parts of a text node (TextNodeElement.GetTextPartIds/GetTextPart, 216_Signals reads a
// label's pay-item numbers so): a part a non-empty line of the node, given as a text block holding that line.
using System.Collections.Generic;
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public static class TextNodeElementParts
    {
        extension(TextNodeElement node)
        {
            public IList<TextPartId> GetTextPartIds(TextQueryOptions options)
            {
                string[] lines = TextData.Lines(node.Data);
                return Enumerable.Range(0, lines.Length).Where(i => lines[i].Length > 0).Select(i => new TextPartId(i)).ToList();
            }

            public TextBlock GetTextPart(TextPartId id)
            {
                TextBlock block = new TextBlock(null, node.Data.Model == null ? null : new DgnModel(node.Data.Model));
                block.AppendText(TextData.Lines(node.Data)[id.Line]);
                return block;
            }
        }
    }
}
