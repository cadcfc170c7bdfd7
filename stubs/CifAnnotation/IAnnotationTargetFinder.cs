// Stand-in for the civil engine's native IAnnotationTargetFinder (Bentley.Cif.Annotation.IAnnotationTargetFinder): an opaque native object that the
// managed annotation wrappers only point at.
namespace Bentley.Cif.Annotation
{
    public struct IAnnotationTargetFinder
    {
    }
}
