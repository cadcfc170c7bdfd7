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
///  Class Wrapper of ProfilePointEntity
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.ProfilePointEntity"/> in the unmanaged API.
/// </summary>
public abstract class ProfilePointEntity : FeaturizedModelEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe ProfilePointEntity
        (
        Bentley.Cif.GeometryModel.SDK.ProfilePointEntity*    native
        ) : base( (Bentley.Cif.SDK.ConsensusItem*)native )
        {
        }

        /// <summary>
        ///  Setter Position
        /// </summary>
        public Bentley.GeometryNET.DPoint3d Coordinates
        {
        // This setter ignores its value and there is no getter, so assigning Coordinates on this
        // type has no effect.
        set
        {
        }
        }
    } // ProfilePointEntity
}
