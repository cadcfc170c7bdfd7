// Stand-in for the civil engine's native IAnnotationTargetProvider (Bentley.Cif.Annotation.IAnnotationTargetProvider): an opaque native object that the
// managed annotation wrappers only point at.
namespace Bentley.Cif.Annotation
{
    public struct IAnnotationTargetProvider
    {
    }
}
