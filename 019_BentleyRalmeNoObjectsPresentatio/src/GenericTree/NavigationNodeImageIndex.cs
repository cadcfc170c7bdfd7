/*
 * Gives the icon positions that the nodes' GetImageIndex overrides return as integers.
 */
namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal enum NavigationNodeImageIndex
    {
        RootNode = 0,
        Class = 1,
        RelationShipDirect = 2,
        RelationShipReverse = 3,
        Default = 4,
    }
}
