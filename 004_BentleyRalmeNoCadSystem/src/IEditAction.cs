/*
 * An edit action entry with a priority; it may be a separator.
 */
namespace Bentley.RalmeNo.CadSystem
{
    public interface IEditAction
    {
        EditActionPriority Priority { get; }
        bool IsSeparator { get; } 
    }
}
