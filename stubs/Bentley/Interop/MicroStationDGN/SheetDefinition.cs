// Stand-in for the host's COM sheet definition (Bentley.Interop.MicroStationDGN.SheetDefinition): a model's annotation
// scale (the model's "AnnotationScale" property, 1 when unset) and its sheet name.
namespace Bentley.Interop.MicroStationDGN
{
    public class SheetDefinition
    {
        internal SheetDefinition(double annotationScaleFactor)
        {
            AnnotationScaleFactor = annotationScaleFactor;
        }

        public double AnnotationScaleFactor { get; set; }

        /// <summary>The sheet's name (its number on a sheet index): the model's sheet name, else the model's name.</summary>
        public string SheetName { get; set; }

        /// <summary>The sheet's number in the sheet order, its paper form's name and its size in UORs.</summary>
        public int SheetNumber { get; set; }
        public string FormName { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
    }
}
