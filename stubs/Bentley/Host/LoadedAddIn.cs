// Stand-in host's record of one loaded add-in: its task id, assembly, the instance the host created and its key-in table.
using System.Collections.Generic;
using System.Reflection;

namespace Bentley.Host
{
    public sealed class LoadedAddIn
    {
        public string TaskId { get; internal set; }
        public Assembly Assembly { get; internal set; }
        public object Instance { get; internal set; }
        public List<KeyinHandler> Keyins { get; } = new List<KeyinHandler>();
    }
}
