// Stand-in for Autodesk.AutoCAD.Runtime.ProgressMeter: the host's status-bar progress meter. The stand-in keeps
// the count and prints the message when the meter starts and the count reached when it stops.
using AutodeskHost;

namespace Autodesk.AutoCAD.Runtime
{
    public class ProgressMeter : System.IDisposable
    {
        private string message = "";
        private bool running;

        public int Limit { get; private set; }
        public int Position { get; private set; }

        public void Start() => Start("");

        public void Start(string displayString)
        {
            message = displayString ?? "";
            Position = 0;
            running = true;
            HostConsole.WriteLine(message);
        }

        public void SetLimit(int max) => Limit = max;

        public void MeterProgress()
        {
            if (Position < Limit) Position++;
        }

        public void Stop()
        {
            if (!running) return;
            running = false;
            HostConsole.WriteLine(message + ": " + Position + " of " + Limit);
        }

        public void Dispose() => running = false;
    }
}
