/*
 * Registered through ISessionManager.AddEditActionSource; TestPath gets a hit path and an array to
 * add actions to.
 */
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IEditActionSource
    {
        void TestPath( DPoint3d worldPoint, Graphics.IViewport viewPort, IHitPath path, IEditActionArray actionArray );
    }
}
