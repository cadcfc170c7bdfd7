// Stand-in for the host's COM sheet definition (Bentley.Interop.MicroStationDGN.SheetDefinition): a model's annotation
// scale (the model's "AnnotationScale" property, 1 when unset).
namespace Bentley.Interop.MicroStationDGN
{
    public class SheetDefinition
    {
        internal SheetDefinition(double annotationScaleFactor)
        {
            AnnotationScaleFactor = annotationScaleFactor;
        }

        public double AnnotationScaleFactor { get; set; }
    }
}
