// Stand-in for the Bentley CAD host program (ustation.exe), which cannot be had here. It reads key-ins, one a line, from
// standard input and from -c "k1; k2" on the command line, and runs each through the host's key-in dispatch
// (Bentley.Host.KeyinDispatcher): "mdl load <task id or dll path>" creates an add-in as the host does, its key-in table
// routes its key-ins, and the host key-ins (file new/open/save, define, place, reports export, update, reset, ...) work
// on the in-memory design file. A design file path on the command line is opened (created when it does not exist).
// "exit" or the end of input ends it. Tests drive the same dispatch in-process through Ustation.Run.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Bentley.Host;

namespace Ustation
{
    public static class Ustation
    {
        [STAThread]
        public static int Main(string[] args)
        {
            // The host is a native program: its add-ins find no managed entry assembly. The work runs in a domain
            // of its own (same folder and config), where Assembly.GetEntryAssembly() is null as under the host.
            if (AppDomain.CurrentDomain.IsDefaultAppDomain())
            {
                AppDomain host = AppDomain.CreateDomain("ustation", null, AppDomain.CurrentDomain.SetupInformation);
                host.SetData("args", args);
                host.DoCallBack(() => AppDomain.CurrentDomain.SetData("exit", Main((string[])AppDomain.CurrentDomain.GetData("args"))));
                return (int)host.GetData("exit");
            }
            // Input is read on its own thread while this one keeps the window messages flowing (add-ins' timers tick).
            BlockingCollection<string> lines = new BlockingCollection<string>();
            Thread reader = new Thread(() =>
            {
                string l;
                while ((l = Console.In.ReadLine()) != null) lines.Add(l);
                lines.CompleteAdding();
            }) { IsBackground = true };
            reader.Start();
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "-c" && i + 1 < args.Length)
                {
                    foreach (string keyin in args[++i].Split(';'))
                        if (!Keyin(keyin)) return 0;
                }
                else
                    Keyin((File.Exists(args[i]) ? "file open \"" : "file new \"") + args[i] + "\"");
            }
            while (!lines.IsCompleted)
            {
                string line;
                if (lines.TryTake(out line, 20))
                {
                    if (!Keyin(line)) break;
                }
                else
                    Application.DoEvents();
            }
            return 0;
        }

        /// <summary>Runs key-ins in this process as if typed into the host and returns what the host printed meanwhile.</summary>
        public static string Run(params string[] keyins)
        {
            TextWriter previous = HostRuntime.Out;
            StringWriter output = new StringWriter();
            HostRuntime.Out = output;
            try
            {
                foreach (string keyin in keyins)
                    Keyin(keyin);
            }
            finally
            {
                HostRuntime.Out = previous;
            }
            previous.Write(output.ToString());
            return output.ToString();
        }

        /// <summary>A fresh host: unloads every add-in and forgets the design file, variables and tool.</summary>
        public static void Reset()
        {
            HostRuntime.Reset();
        }

        /// <summary>One key-in; false for exit.</summary>
        private static bool Keyin(string keyin)
        {
            string text = keyin.Trim();
            if (text.Equals("exit", StringComparison.OrdinalIgnoreCase) || text.Equals("quit", StringComparison.OrdinalIgnoreCase))
                return false;
            try
            {
                HostRuntime.Keyin(text);
            }
            catch (Exception ex)
            {
                HostRuntime.Print("Key-in failed: " + ex.GetType().Name + ": " + ex.Message);
            }
            return true;
        }
    }
}
