/*
 * Exposes the category that owns an object, as a read-only property.
 */
namespace Bentley.RalmeNo.ContentManagementModel
{
    public interface ICategorized
    {
        Category ParentCategory { get; }
    }
}
