// Stand-in for the host's answer of a lightweight property's null check (Bentley.ECObjects.Lightweight.LWIsNullReturnValue).
namespace Bentley.ECObjects.Lightweight
{
    public enum LWIsNullReturnValue
    {
        no = 0,
        yes = 1,
        LWIsNullReturnValue_NotNull = no,
    }
}
