/*
 * An abstract geometry aspect provider that adds one required step: applying cross-section cut
 * graphics symbology to a featurized entity.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public abstract class GeometricGeometryAspectProvider : GeometryAspectProvider
    {
        public abstract ApplyGeometryAspectResult ApplyXSCutGraphicsSymbology (IObjectTracker objectSpace, string draw, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info);
    }
}
