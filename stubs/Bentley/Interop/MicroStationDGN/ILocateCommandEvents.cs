// Stand-in for the host's COM locate command (Bentley.Interop.MicroStationDGN.ILocateCommandEvents): the command
// CommandState.StartLocate makes the active tool; the host's "point absolute" key-in locates the element at the point
// (of the types the command's criteria include), offers it to LocateFilter and, when accepted, to Accept (else
// LocateFailed); "reset" calls LocateReset. Internal, as the COM Element its members take.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface ILocateCommandEvents
    {
        void Accept(Element Element, ref Point3d Point, View View);
        void Cleanup();
        void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode);
        void LocateFailed();
        void LocateFilter(Element Element, ref Point3d Point, ref bool Accepted);
        void LocateReset();
        void Start();
    }
}
