/*
 * Declares type checks for object settings, against a featurized entity or against other settings,
 * and lets a settings object test and set a schema and class target with a subcategory.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.ContentManagementModel
{
    public interface ISubsurfaceObjectSettings
    {
        bool IsSameTypeAsEntity(FeaturizedEntity entity);
    }

    public interface ISubCategorizedApplicationObjectSettings
    {
        bool SupportsTarget(string schemaName, string className);

        void SetTarget(string schemaName, string className, string subcategory);

        bool IsSameType(ObjectSettings objectSettings);
    }
}
