// Stand-in for the host's model reference's model information (Bentley.DgnPlatformNET.DgnModelRef.GetModelInfo), as 204
// reads it from the active model reference: the information of the model it refers to.
namespace Bentley.DgnPlatformNET
{
    public static class DgnModelRefModelInfo
    {
        public static ModelInfo GetModelInfo(this DgnModelRef modelRef)
        {
            return new ModelInfo(modelRef.RefData);
        }
    }
}
