// Stand-in for the host's kind of a change (Bentley.EC.Persistence.ChangeClassification): where it came from.
namespace Bentley.EC.Persistence
{
    public enum ChangeClassification
    {
        Default = 0,
        UserSpecified = 1,
        UndoOperations = 2,
        PredefinedXml = 3,
        ArchiveXml = 4,
    }
}
