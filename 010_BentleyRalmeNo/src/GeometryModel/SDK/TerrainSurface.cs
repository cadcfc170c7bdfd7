using Bentley.Cif.GeometryModel.SDK;
using Bentley.Cif.SDK;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Common;
using Bentley.GeometryNET.Structs;
using Bentley.TerrainModelNET;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
///  Class Wrapper of TerrainSurface
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.TerrainSurface"/> in the unmanaged API.
/// </summary>
public abstract partial class TerrainSurface : SurfaceEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe TerrainSurface
        (
        Bentley.Cif.GeometryModel.SDK.TerrainSurface*    native
        ) : base( (Bentley.Cif.GeometryModel.SDK.Surface*)native )
        {
        }

        /// <summary>
        ///  Accessor (setter) for the _AssignDTM property
        /// </summary>
        protected virtual void _AssignDTM (Bentley.TerrainModelNET.DTM dtm)
        {
        }

        /// <summary>
        ///  Accessor (getter) for the _Clone property
        /// </summary>
        protected virtual TerrainSurface _Clone ()
        {
        // The base implementation has no native clone, so Clone returns null unless a subclass
        // overrides _Clone.
        return null;
        }
        /// <summary>
        /// Public entry points forward to protected virtual hooks; in this class AssignDTM does
        /// nothing unless a subclass overrides _AssignDTM.
        /// </summary>
        public void             AssignDTM(Bentley.TerrainModelNET.DTM dtm)
        {
            _AssignDTM(dtm);
        }
        /// <summary>
        /// Callers must handle a null result, because the base _Clone always returns null.
        /// </summary>
        public TerrainSurface Clone()
        {
            return _Clone()
            ;
        }
    } // TerrainSurface
}
