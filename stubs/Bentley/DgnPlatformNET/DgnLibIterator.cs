// Stand-in for the host's library iterator (Bentley.DgnPlatformNET.DgnLibIterator): the design libraries the
// configuration variable MS_DGNLIBLIST lists (paths separated by ';'), those that exist, each as a file not yet loaded
// (LoadDgnFile reads it).
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DgnLibIterator : IEnumerable<DgnFile>
    {
        private readonly List<string> paths;

        public DgnLibIterator(Bentley.MstnPlatformNET.DgnLibSelector selector)
        {
            string list;
            HostRuntime.Variables.TryGetValue("MS_DGNLIBLIST", out list);
            paths = (list ?? string.Empty).Split(';').Select(p => p.Trim()).Where(p => p.Length > 0 && File.Exists(p)).ToList();
        }

        public IEnumerator<DgnFile> GetEnumerator()
        {
            return paths.Select(p => DgnFile.Create(DgnDocument.CreateForLocalFile(p), DgnFileOpenMode.ReadOnly).DgnFile).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
