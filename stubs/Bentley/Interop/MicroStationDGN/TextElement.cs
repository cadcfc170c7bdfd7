// Stand-in for the host's COM text element interface (Bentley.Interop.MicroStationDGN.TextElement).
namespace Bentley.Interop.MicroStationDGN
{
    public interface TextElement : _Element
    {
        string Text { get; set; }
        /// <summary>The element's own text style (height, width, justification); setting it copies the style into the element.</summary>
        TextStyle TextStyle { get; set; }
        /// <summary>The text's origin in master units.</summary>
        Point3d Origin { get; }
        /// <summary>The enter-data fields of the text (runs of the host's field character '_'), numbered from 1.</summary>
        int DataEntryRegionsCount { get; }
        DataEntryRegion get_DataEntryRegion(int Index);
    }
}
