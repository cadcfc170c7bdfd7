// Stand-in for the host's COM view (Bentley.Interop.MicroStationDGN.View): a view window by its number, the area it
// shows (origin and extents in master units) and its redraw.
namespace Bentley.Interop.MicroStationDGN
{
    public interface View
    {
        int Index { get; }
        Point3d Origin { get; set; }
        Point3d Extents { get; set; }
        void Redraw();
        /// <summary>Whether the view window is open (on).</summary>
        bool IsOpen { get; set; }
        Matrix3d Rotation { get; }
    }
}
