using Bentley.Cif.GeometryModel.SDK;
using Bentley.Cif.SDK;
using System;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
///  Class Wrapper of ImportedEntity
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.ImportedEntity"/> in the unmanaged API.
/// </summary>
public abstract class ImportedEntity : FeaturizedModelEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe ImportedEntity
        (
        Bentley.Cif.GeometryModel.SDK.ImportedEntity*    native
        ) : base( (Bentley.Cif.SDK.ConsensusItem*)native )
        {
        }
        /// <summary>
        /// The cast is valid only because the constructor stored this same ImportedEntity pointer
        /// as m_native.
        /// </summary>
        internal unsafe Bentley.Cif.GeometryModel.SDK.ImportedEntity* GetNativeP()
        {
        return   (Bentley.Cif.GeometryModel.SDK.ImportedEntity*)m_native;
        }
        public unsafe Int32 Type
        {
            get
            {
            // Reads the native type code on each access; nothing is cached on the managed side.
            Int32 retVal = NativeMethods.ImportedEntity_getType (  GetNativeP()
            );
            // Keeps this wrapper alive until the native read completes, so a finalizer cannot
            // release m_native during the call.
            System.GC.KeepAlive (this);
            return retVal;}
        }
    } // ImportedEntity
}
