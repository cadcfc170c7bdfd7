/*
 * Two choices; Both is zero, so it is the default value.
 */
namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public enum CustomDisplayOption
    {
        Both = 0,
        RemoveOnly = 1
    }
}
