// Stand-in host key-ins "mdl load <task id or dll path> [arguments]" and "mdl unload <task id>".
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Host.Keyins
{
    internal static class MdlKeyins
    {
        [HostKeyin("mdl load")]
        private static void Load(string unparsed)
        {
            List<string> words = KeyinDispatcher.SplitArguments(unparsed);
            if (words.Count == 0)
            {
                HostRuntime.Print("mdl load: task id or path expected");
                return;
            }
            AddInLoader.Load(words[0], words.Skip(1).ToArray());
        }

        [HostKeyin("mdl unload")]
        private static void Unload(string unparsed)
        {
            LoadedAddIn addIn = HostRuntime.AddIns.FirstOrDefault(a => string.Equals(a.TaskId, unparsed.Trim(), StringComparison.OrdinalIgnoreCase));
            if (addIn == null)
                HostRuntime.Print("MDL application " + unparsed.Trim() + " is not loaded");
            else
                AddInLoader.Unload(addIn);
        }
    }
}
