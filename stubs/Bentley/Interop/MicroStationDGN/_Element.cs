// Stand-in for the host's COM element interface (Bentley.Interop.MicroStationDGN._Element; named with its underscore so it stands clear of the host .NET API's Element): the members the parts call;
// Bentley.Host.Com.ElementObject implements it over the stand-in's ElementData.
namespace Bentley.Interop.MicroStationDGN
{
    public interface _Element
    {
        bool IsTextElement();
        bool IsTextNodeElement();
        bool IsShapeElement();
        bool IsCellElement();
        bool IsDimensionElement();

        /// <summary>Whether the element is drawn (every stand-in element with points is).</summary>
        bool IsGraphical { get; }
        long ID { get; }
        /// <summary>The element's extent in master units.</summary>
        Range3d Range { get; }
        void Rewrite();
        void Redraw(MsdDrawingMode DrawMode = MsdDrawingMode.msdDrawingModeNormal);
        Level Level { get; set; }
        int Color { get; set; }
        LineStyle LineStyle { get; set; }
        int LineWeight { get; set; }
        MsdElementClass Class { get; set; }
    }
}
