// Stand-in for Autodesk.AutoCAD.DatabaseServices.AnnotationScale: a named paper-to-drawing scale (e.g. 1:40), the
// context of the drawing's annotation scale list (ObjectContextCollection "ACDB_ANNOTATIONSCALES").
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AnnotationScale : ObjectContext
    {
        public override string Name { get; set; } = "1:1";
        public double PaperUnits { get; set; } = 1.0;
        public double DrawingUnits { get; set; } = 1.0;
        /// <summary>Paper units per drawing unit.</summary>
        public double Scale => PaperUnits / DrawingUnits;
    }
}
