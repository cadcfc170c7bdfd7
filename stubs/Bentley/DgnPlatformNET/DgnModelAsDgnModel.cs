// Stand-in for the host's model reference cast to its model (Bentley.DgnPlatformNET.DgnModelRef.AsDgnModel), as 193 calls
// it on a model: the stand-in's models are their own references.
namespace Bentley.DgnPlatformNET
{
    public static class DgnModelAsDgnModel
    {
        public static DgnModel AsDgnModel(this DgnModelRef modelRef)
        {
            return modelRef as DgnModel ?? new DgnModel(modelRef.RefData);
        }
    }
}
