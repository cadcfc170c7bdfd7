/*
 * Associates coordinates and snap info with a point entity, optionally checking for circular
 * dependencies.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Objects;
    using Bentley.GeometryNET;

    public interface ISnapPointAssociator
    {
        void SetPointSnap(DPoint3d pointCoordinates, SnapInfo snapInfo, IObjectTracker objectSpace, PointEntity2d pointEntity, bool checkForCircularDependancies);
    }
}
