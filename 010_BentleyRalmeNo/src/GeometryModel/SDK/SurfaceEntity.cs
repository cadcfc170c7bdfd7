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
///  Class Wrapper of SurfaceEntity
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.SurfaceEntity"/> in the unmanaged API.
/// </summary>
public abstract class SurfaceEntity : FeaturizedModelEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        internal unsafe SurfaceEntity
        (
        Bentley.Cif.GeometryModel.SDK.Surface*           native
        ) : base( (Bentley.Cif.SDK.ConsensusItem*)native )
        {
        }
    } // SurfaceEntity
}
