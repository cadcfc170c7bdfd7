/*
 * Reports whether applying a geometry aspect failed or succeeded.
 */
namespace Bentley.RalmeNo.ContentManagementModel
{
    public enum ApplyGeometryAspectResult
    {
        Error,
        Success
    }
}
