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
///  Class Wrapper of ImportedEntities
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.ImportedEntities"/> in the unmanaged API.
/// </summary>
public abstract class ImportedEntities : FeaturizedModelEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe ImportedEntities
        (
        Bentley.Cif.GeometryModel.SDK.ImportedEntities*      native
        ) : base( (Bentley.Cif.SDK.ConsensusItem*)native )
        {
        }
        /// <summary>
        /// Valid only because the constructor stored an ImportedEntities pointer as m_native.
        /// </summary>
        internal unsafe Bentley.Cif.GeometryModel.SDK.ImportedEntities* GetNativeP()
        {
        // The cast undoes the ConsensusItem upcast done in the constructor.
        return   (Bentley.Cif.GeometryModel.SDK.ImportedEntities*)m_native;
        }
    } // ImportedEntities
}
