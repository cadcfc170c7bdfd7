// Stand-in for the host's work space manager (Bentley.MstnPlatformNET.Internal.WorkSpaceManager), from the host's
// configuration variables: the active work set is _USTN_WORKSETNAME with its .cfg _USTN_WORKSETCFG; the work spaces
// are the folders below _USTN_WORKSPACESROOT (their work sets in <work space>/WorkSets). Creating a work set writes its
// <name>.dgnws (a design file holding the work set's name and description) in the work space's work sets folder.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.Host;

namespace Bentley.MstnPlatformNET.Internal
{
    public static class WorkSpaceManager
    {
        public static DgnWorkSet ActiveWorkSet
        {
            get
            {
                return new DgnWorkSet(ConfigurationManager.GetVariable("_USTN_WORKSETNAME"), ConfigurationManager.GetVariable("_USTN_WORKSETCFG"));
            }
        }

        public static IList<DgnWorkSpace> FetchWorkSpaces()
        {
            string root = ConfigurationManager.GetVariable("_USTN_WORKSPACESROOT");
            if (string.IsNullOrEmpty(root) || !Directory.Exists(root))
                return new List<DgnWorkSpace>();
            return Directory.GetDirectories(root).OrderBy(d => d)
                .Select(d => new DgnWorkSpace(Path.GetFileName(d), Path.Combine(d, "WorkSets"))).ToList();
        }

        public static CreateWorkItemStatus CreateWorkSet(ref DgnWorkSet workSet, DgnWorkSpace workSpace, string name, string description,
            string rootFolder, string standardsFolder, string dgnwsFolder, object options)
        {
            string dgnws = Path.Combine(workSpace.WorkSetsFolder, name + ".dgnws");
            if (File.Exists(dgnws))
                return CreateWorkItemStatus.AlreadyExists;
            Directory.CreateDirectory(workSpace.WorkSetsFolder);
            DesignData design = DesignData.CreateNew(dgnws);
            design.Properties["WorkSet"] = name;
            design.Properties["WorkSet.Description"] = description ?? string.Empty;
            DesignFileFormat.Save(design, dgnws);
            workSet = new DgnWorkSet(name, Path.Combine(workSpace.WorkSetsFolder, name + ".cfg"));
            return CreateWorkItemStatus.Success;
        }
    }
}
