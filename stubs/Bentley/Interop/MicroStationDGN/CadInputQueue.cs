// Stand-in for the host's COM input queue (Bentley.Interop.MicroStationDGN.CadInputQueue): a sent key-in runs through the
// stand-in host's key-in dispatch.
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class CadInputQueue : global::MicroStationDGN.CadInputQueue
    {
        void global::MicroStationDGN.CadInputQueue.SendDataPoint(global::MicroStationDGN.Point3d Point, int View)
        {
            SendDataPoint(new Point3d { X = Point.X, Y = Point.Y, Z = Point.Z }, View);
        }

        /// <summary>
        /// Waits for the user's next input, which the stand-in host reads as a line of its standard input:
        /// "point absolute x,y[,z]" is a data point (master units), "reset" (or the end of input) a reset, any other line
        /// a key-in. Inputs of none of the kinds asked for (msdCadInputTypeAny takes every kind) are passed over; a reset
        /// always ends the wait.
        /// </summary>
        global::MicroStationDGN.CadInputMessage global::MicroStationDGN.CadInputQueue.GetInput(global::MicroStationDGN.MsdCadInputType Type1,
            global::MicroStationDGN.MsdCadInputType Type2, global::MicroStationDGN.MsdCadInputType Type3, global::MicroStationDGN.MsdCadInputType Type4)
        {
            global::MicroStationDGN.MsdCadInputType[] kinds = { Type1, Type2, Type3, Type4 };
            while (true)
            {
                Bentley.Host.Com.CadInputMessageObject message = Bentley.Host.Com.CadInputMessageObject.Parse(System.Console.In.ReadLine());
                if (message.InputType == global::MicroStationDGN.MsdCadInputType.msdCadInputTypeReset
                    || System.Array.Exists(kinds, k => k == global::MicroStationDGN.MsdCadInputType.msdCadInputTypeAny || k == message.InputType))
                    return message;
            }
        }

        public void SendCommand(string Command, bool TreatLikeKeyboardInput = false)
        {
            HostRuntime.Keyin(Command);
        }

        /// <summary>Runs the key-in; key-ins joined by ";" run one after another.</summary>
        public void SendKeyin(string Keyin)
        {
            foreach (string keyin in Keyin.Split(';'))
                HostRuntime.Keyin(keyin);
        }

        /// <summary>A data point (master units) to the active command, as the key-in "point absolute".</summary>
        public void SendDataPoint(Point3d Point, int View = 1)
        {
            HostRuntime.Keyin(string.Format(System.Globalization.CultureInfo.InvariantCulture, "point absolute {0:R},{1:R},{2:R}", Point.X, Point.Y, Point.Z));
        }

        /// <summary>A data point (master units) passed by reference, as the host's interop declares it; generic, so that to
        /// Visual Basic (which passes by reference anyway) it is no second overload differing only by ByRef.</summary>
        public void SendDataPoint<TPoint>(ref TPoint Point, int View = 1) where TPoint : struct
        {
            SendDataPoint((Point3d)(object)Point, View);
        }

        /// <summary>A data point in a view (the stand-in has one drawing space, so the view is not used).</summary>
        public void SendDataPoint(Point3d Point, View View)
        {
            SendDataPoint(Point, View == null ? 1 : View.Index);
        }

        /// <summary>Hands a message to a loaded host application (the stand-in prints it; it has no such applications).</summary>
        public void SendMessageToApplication(string MdlApplication, string Message)
        {
            HostRuntime.Print("[" + MdlApplication + "] " + Message);
        }

        void global::MicroStationDGN.CadInputQueue.SendDataPoint(global::MicroStationDGN.Point3d Point, View View)
        {
            SendDataPoint(Point, View);
        }

        /// <summary>
        /// A data point that locates the element for the active command: at the point given, or, where that is the
        /// zero point, at the element's first point.
        /// </summary>
        void global::MicroStationDGN.CadInputQueue.SendDataPointForLocate(global::MicroStationDGN.Element Element, global::MicroStationDGN.Point3d Point, View View, int Mode)
        {
            ElementData data = ((Bentley.Host.Com.ElementObject)Element).Data;
            Point3d point = Point;
            if (Point.X == 0 && Point.Y == 0 && Point.Z == 0 && data.Points.Count > 0)
            {
                double uor = data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : data.Model.UorPerMaster;
                point = new Point3d { X = data.Points[0].X / uor, Y = data.Points[0].Y / uor, Z = data.Points[0].Z / uor };
            }
            SendDataPoint(point, View);
        }

        public void SendReset()
        {
            HostRuntime.Keyin("reset");
        }
    }
}
