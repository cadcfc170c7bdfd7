// Stand-in for the civil engine's native AnnotationProvider (Bentley.Cif.Annotation.AnnotationProvider): an opaque native object that the
// managed annotation wrappers only point at.
namespace Bentley.Cif.Annotation
{
    public struct AnnotationProvider
    {
    }
}
