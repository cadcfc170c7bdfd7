// The Autodesk host stand-in's program (acad.exe): reads commands from standard input, one a line, and runs
// them (see AcadSession). Forms a command leaves open stay usable: the input is read on its own thread while
// this one keeps the window messages flowing. At the end of input it waits for open forms to close, then quits.
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Windows.Forms;

namespace Acad
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            // The host is a native program: its plug-ins find no managed entry assembly. The work runs in a domain
            // of its own (same folder and config), where Assembly.GetEntryAssembly() is null as under the host.
            if (AppDomain.CurrentDomain.IsDefaultAppDomain())
            {
                var host = AppDomain.CreateDomain("acad", null, AppDomain.CurrentDomain.SetupInformation);
                host.SetData("args", args);
                host.DoCallBack(() => AppDomain.CurrentDomain.SetData("exit", Main((string[])AppDomain.CurrentDomain.GetData("args"))));
                return (int)host.GetData("exit");
            }
            var lines = new BlockingCollection<string>();
            var reader = new Thread(() =>
            {
                string l;
                while ((l = Console.In.ReadLine()) != null) lines.Add(l);
                lines.CompleteAdding();
            }) { IsBackground = true };
            reader.Start();

            string Next()
            {
                while (true)
                {
                    if (lines.TryTake(out var l, 20)) return l;
                    if (lines.IsCompleted) return null;
                    Application.DoEvents();
                }
            }

            var session = new AcadSession(Next, Console.Out);
            foreach (var a in args) session.Execute(a);
            session.Run();
            while (!session.HasQuit && Application.OpenForms.Count > 0)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            if (!session.HasQuit) session.Execute("QUIT");
            return 0;
        }
    }
}
