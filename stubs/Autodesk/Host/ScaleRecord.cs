// Plumbing of the Autodesk host stand-in (no host API): one annotation scale of a drawing, kept as an object of the
// drawing's scale list (dictionary ACAD_SCALELIST of the named-objects dictionary), so it is saved with the drawing,
// rolled back with a transaction, erased and purged like any object. The ObjectContextCollection
// "ACDB_ANNOTATIONSCALES" shows these records as AnnotationScale contexts.
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    internal sealed class ScaleRecord : DBObject
    {
        private string name = "";
        private double paperUnits = 1, drawingUnits = 1;

        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public double PaperUnits { get => paperUnits; set { RecordChange(); paperUnits = value; } }
        public double DrawingUnits { get => drawingUnits; set { RecordChange(); drawingUnits = value; } }
    }
}
