// Stand-in for the host's COM primitive command (Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents): the
// command CommandState.StartPrimitive makes the active tool; the host's "point absolute" key-in hands it data points
// and "reset" a reset (the stand-in has no cursor, so Dynamics is not called).
namespace Bentley.Interop.MicroStationDGN
{
    public interface IPrimitiveCommandEvents
    {
        void Start();
        void Cleanup();
        void DataPoint(ref Point3d Point, View View);
        void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode);
        void Keyin(string Keyin);
        void Reset();
    }
}
