// Stand-in for the host's order and filter of a change set's enumeration (Bentley.EC.Persistence.ChangeSetEnumeratorFlags).
namespace Bentley.EC.Persistence
{
    [System.Flags]
    public enum ChangeSetEnumeratorFlags
    {
        NormalOrder = 0,
        ExcludeRelationshipInstancesMarkedForDeletion = 1,
        IncludeOnlyRelationshipInstancesMarkedForDeletion = 2,
    }
}
