// Stand-in for the host's model-activate events: the objects registered through the COM application hear before
// and after a model of the active file is made active ("model active").
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host
{
    internal static class ModelActivation
    {
        internal static List<IModelActivateEvents> Handlers { get; } = new List<IModelActivateEvents>();

        internal static void Before(ModelData model)
        {
            Forget();
            foreach (IModelActivateEvents handler in Handlers.ToArray())
                handler.BeforeActivate(new ModelReference(model));
        }

        internal static void After(ModelData model)
        {
            Forget();
            foreach (IModelActivateEvents handler in Handlers.ToArray())
                handler.AfterActivate(new ModelReference(model));
        }

        /// <summary>Drops the handlers that are add-ins no longer loaded.</summary>
        private static void Forget()
        {
            Handlers.RemoveAll(h => h is IHostedAddIn && !HostRuntime.AddIns.Exists(a => a.Instance == (object)h));
        }
    }
}
