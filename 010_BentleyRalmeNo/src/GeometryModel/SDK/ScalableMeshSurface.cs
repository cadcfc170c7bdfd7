using Bentley.Cif.GeometryModel.SDK;
using Bentley.Cif.SDK;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Common;
using Bentley.GeometryNET.Structs;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
///  Class Wrapper of ScalableMeshSurface
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.ScalableMeshSurface"/> in the unmanaged API.
/// </summary>
public abstract class ScalableMeshSurface : SurfaceEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        internal unsafe ScalableMeshSurface
        (
        Bentley.Cif.GeometryModel.SDK.ScalableMeshSurface*    native
        ) : base( (Bentley.Cif.GeometryModel.SDK.Surface*)native )
        {
        }

        /// <summary>
        ///  Accessor (setter) for the _AssignGeometry property
        /// </summary>
        protected virtual void _AssignGeometry (Bentley.GeometryNET.PolyfaceHeader polyface)
        {
        }
        /// <summary>
        /// Forwards to the virtual hook; the base _AssignGeometry ignores the polyface, so a
        /// subclass must override it for this call to have any effect.
        /// </summary>
        public void             AssignGeometry(Bentley.GeometryNET.PolyfaceHeader polyface)
        {
            _AssignGeometry(polyface);
        }
    } // ScalableMeshSurface
}
