// Stand-in for the host's model reference lookups (Bentley.DgnPlatformNET.DgnModelRef.GetDgnModel, GetDgnFile) for any model
// reference (a model is its own reference; an attachment has its own members that take precedence).
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static class DgnModelRefModel
    {
        extension(DgnModelRef modelRef)
        {
            /// <summary>The model this reference is.</summary>
            public DgnModel GetDgnModel()
            {
                return modelRef as DgnModel ?? new DgnModel(modelRef.RefData);
            }

            /// <summary>The design file of the model this reference is.</summary>
            public DgnFile GetDgnFile()
            {
                return new DgnFile(modelRef.RefData.Design);
            }
        }
    }
}
