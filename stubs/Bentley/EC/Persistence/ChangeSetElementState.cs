// Stand-in for the host's state of an instance in a change set (Bentley.EC.Persistence.ChangeSetElementState). The parts
// name the states in several ways; each name is one of the five states.
namespace Bentley.EC.Persistence
{
    public enum ChangeSetElementState
    {
        Unknown = 0,
        UnInitialized = Unknown,
        Unset = Unknown,
        New = 1,
        Create = New,
        Add = New,
        Created = New,
        Inserted = New,
        Modified = 2,
        Modify = Modified,
        Deleted = 3,
        Delete = Deleted,
        Removed = Deleted,
        Added = New,
        Updated = Modified,
        Update = Modified,
        Changed = Modified,
        DeletedInDataset = Deleted,
        ChangeSetElementStateDelete = Deleted,
        Unchanged = 4,
        NotModified = Unchanged,
    }
}
