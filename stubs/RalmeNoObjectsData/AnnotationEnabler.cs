// Stand-in for the civil engine's annotation enabler (Bentley.RalmeNo.Objects.Data.AnnotationEnabler): what an
// annotation provider collects (AnnotationProvider._CollectEnablers) for the native engine to annotate with. The
// parts only collect them into a list, so it has no members of its own.
namespace Bentley.RalmeNo.Objects.Data
{
    public class AnnotationEnabler
    {
    }
}
