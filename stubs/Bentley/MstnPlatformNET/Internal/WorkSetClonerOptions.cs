// Stand-in for the host's work set cloning options (Bentley.MstnPlatformNET.Internal.WorkSetClonerOptions): the work
// space, the target and the source folder of a clone.
using Bentley.DgnPlatformNET;

namespace Bentley.MstnPlatformNET.Internal
{
    public class WorkSetClonerOptions
    {
        public WorkSetClonerOptions(DgnWorkSpace workSpace, string targetFolder, string sourceFolder)
        {
            WorkSpace = workSpace;
            TargetFolder = targetFolder;
            SourceFolder = sourceFolder;
        }

        public DgnWorkSpace WorkSpace { get; }
        public string TargetFolder { get; }
        public string SourceFolder { get; }
    }
}
