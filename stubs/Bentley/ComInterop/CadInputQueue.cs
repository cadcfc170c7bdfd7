// Stand-in for the host's COM input queue under the interop's older namespace (MicroStationDGN.CadInputQueue), as
// 095_LanbeRio drives it; Bentley.Interop.MicroStationDGN.CadInputQueue implements it.
namespace MicroStationDGN
{
    public interface CadInputQueue
    {
        // SendKeyin, SendReset, SendMessageToApplication, SendDataPoint in a view and SendDataPointForLocate: what
        // 222_SuperSection sends.
        void SendKeyin(string Keyin);
        void SendReset();
        void SendMessageToApplication(string MdlApplication, string Message);
        void SendDataPoint(Point3d Point, Bentley.Interop.MicroStationDGN.View View);
        void SendDataPointForLocate(Element Element, Point3d Point, Bentley.Interop.MicroStationDGN.View View, int Mode = 0);
        void SendCommand(string Command, bool TreatLikeKeyboardInput = false);
        void SendDataPoint(Point3d Point, int View = 1);
        // Kinds not given default to a reset, which always ends the wait, so they add no kind.
        CadInputMessage GetInput(MsdCadInputType Type1 = MsdCadInputType.msdCadInputTypeAny, MsdCadInputType Type2 = MsdCadInputType.msdCadInputTypeReset,
            MsdCadInputType Type3 = MsdCadInputType.msdCadInputTypeReset, MsdCadInputType Type4 = MsdCadInputType.msdCadInputTypeReset);
    }
}
