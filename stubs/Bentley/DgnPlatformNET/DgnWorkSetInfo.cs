// Stand-in for the host's work set information of a design file (Bentley.DgnPlatformNET.DgnWorkSetInfo): the name of the
// work set a file belongs to, kept as the file's "WorkSet" property (a work set's .dgnws file carries its own).
namespace Bentley.DgnPlatformNET
{
    public class DgnWorkSetInfo
    {
        private const string Property = "WorkSet";

        private DgnWorkSetInfo(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public static bool ExistsOnDgnFile(DgnFile file)
        {
            return file.Data != null && file.Data.Properties.ContainsKey(Property);
        }

        /// <summary>The file's work set information; null when it has none.</summary>
        public static DgnWorkSetInfo ExtractFromDgnFile(DgnFile file)
        {
            return ExistsOnDgnFile(file) ? new DgnWorkSetInfo(file.Data.Properties[Property]) : null;
        }

        public WorkSetStatus Write(DgnFile file)
        {
            if (file.Data == null)
                return WorkSetStatus.Error;
            file.Data.Properties[Property] = Name;
            return WorkSetStatus.Success;
        }
    }
}
