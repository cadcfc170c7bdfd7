// Stand-in for the host's model information under the name 099_BraviLia's labels give it (Bentley.DgnPlatformNET
// DgnModelInfo, taken from DgnModelRef.GetModelInfo): the model's ModelInfo, read through.
namespace Bentley.DgnPlatformNET
{
    public sealed class DgnModelInfo
    {
        private readonly ModelInfo info;

        private DgnModelInfo(ModelInfo info)
        {
            this.info = info;
        }

        public static implicit operator DgnModelInfo(ModelInfo info)
        {
            return info == null ? null : new DgnModelInfo(info);
        }

        public double AnnotationScaleFactor { get { return info.AnnotationScaleFactor; } }
        public double UorPerMaster { get { return info.UorPerMaster; } }
    }
}
