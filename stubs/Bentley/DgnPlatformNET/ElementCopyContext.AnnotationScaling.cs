// Stand-in for the host's ElementCopyContext.DisableAnnotationScaling (216_Signals' element clone): whether copies keep
// their size between models of other annotation scales; the stand-in's copies are never rescaled, so it is only kept.
namespace Bentley.DgnPlatformNET
{
    public partial class ElementCopyContext
    {
        public bool DisableAnnotationScaling { get; set; }
    }
}
