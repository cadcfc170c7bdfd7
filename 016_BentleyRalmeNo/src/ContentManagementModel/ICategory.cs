/*
 * Lets a category report its kind as one of the CategoryType values, where Unknown is the first
 * value.
 */
namespace Bentley.RalmeNo.ContentManagementModel
{
    public interface ICategory
    {
        CategoryType GetCategoryType();
    }

    public enum CategoryType
    {
        Unknown,
        ObjectSettings,
        GeometryAspect,
        AnnotationGroup,
        AnnotationDefinition,
        Role,
        LabelDefinition
    }
}
