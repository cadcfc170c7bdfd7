/*
 * Registers an annotation class id under a subcategory name and returns a bool.
 */
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.ContentManagementModel
{
    public interface IApplicationAnnotationDefinitionHost
    {
        bool Register(string subCategoryName, SchemaNameClassNamePair annotationId);
    }
}
