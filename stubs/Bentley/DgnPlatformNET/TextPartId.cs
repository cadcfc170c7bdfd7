// Stand-in for the host's id of a part of a text element (Bentley.DgnPlatformNET.TextPartId): a line of the element's text.
namespace Bentley.DgnPlatformNET
{
    public class TextPartId
    {
        internal TextPartId(int line)
        {
            Line = line;
        }

        internal int Line { get; }
    }
}
