// Stand-in for the C++ runtime start-up's CrtImplementationDetails.ModuleUninitializer: the handlers a module registers
// to run when the domain unloads or the process exits, the latest first.
using System;
using System.Collections;

namespace CrtImplementationDetails
{
    public class ModuleUninitializer : Stack
    {
        private static readonly object s_lock = new object();

        public static readonly ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();

        private ModuleUninitializer()
        {
            AppDomain.CurrentDomain.DomainUnload += RunHandlers;
            AppDomain.CurrentDomain.ProcessExit += RunHandlers;
        }

        public void AddHandler(EventHandler handler)
        {
            lock (s_lock)
                Push(handler);
        }

        private void RunHandlers(object sender, EventArgs arguments)
        {
            lock (s_lock)
            {
                foreach (EventHandler handler in this)
                    handler(sender, arguments);
            }
        }
    }
}
