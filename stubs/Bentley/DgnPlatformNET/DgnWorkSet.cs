// Stand-in for the host's work set (Bentley.DgnPlatformNET.DgnWorkSet): a named work set and the moniker of its .cfg.
namespace Bentley.DgnPlatformNET
{
    public class DgnWorkSet
    {
        internal DgnWorkSet(string name, string cfgPath)
        {
            Name = name;
            CfgMoniker = new WorkSetMoniker(cfgPath);
        }

        public string Name { get; }

        public WorkSetMoniker CfgMoniker { get; }

        /// <summary>Where a work set's file is: its portable name is the path.</summary>
        public class WorkSetMoniker
        {
            internal WorkSetMoniker(string path)
            {
                PortableName = path;
            }

            public string PortableName { get; }
        }
    }
}
