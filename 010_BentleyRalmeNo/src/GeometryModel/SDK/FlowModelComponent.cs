using Bentley.Cif.GeometryModel.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
///  Class Wrapper of FlowModelComponent
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.FlowModelComponent"/> in the unmanaged API.
/// </summary>
public class FlowModelComponent : FeaturizedModelEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe FlowModelComponent
        (
        Bentley.Cif.GeometryModel.SDK.FlowModelComponent* native
        ) : base( (Bentley.Cif.SDK.ConsensusItem*)native )
        {
        }
        /// <summary>
        /// Returns the native object cast to its concrete type; valid only while this wrapper holds
        /// a live native pointer.
        /// </summary>
        internal unsafe Bentley.Cif.GeometryModel.SDK.FlowModelComponent* GetNativeP()
        {
        // m_native is stored as the base ConsensusItem pointer from the constructor, so casting
        // back here relies on that same pointer being passed in.
        return (Bentley.Cif.GeometryModel.SDK.FlowModelComponent*)m_native;
        }
    } // FlowModelComponent
}
