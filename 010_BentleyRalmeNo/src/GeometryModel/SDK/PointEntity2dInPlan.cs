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
///  Class Wrapper of PointEntity2dInPlan
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.PointEntity2dInPlan"/> in the unmanaged API.
/// </summary>
public abstract class PointEntity2dInPlan : PointEntity2d
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe PointEntity2dInPlan
        (
        Bentley.Cif.GeometryModel.SDK.PointEntity2dInPlan*    native
        ) : base( (Bentley.Cif.GeometryModel.SDK.PointEntity2d*)native )
        {
        }
    } // PointEntity2dInPlan
}
