// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectContextManager: a drawing's context collections; the
// stand-in has one, the annotation scales ("ACDB_ANNOTATIONSCALES"); others are null.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ObjectContextManager
    {
        internal const string AnnotationScales = "ACDB_ANNOTATIONSCALES";
        private readonly Database database;
        internal ObjectContextManager(Database database) { this.database = database; }

        public ObjectContextCollection GetContextCollection(string collectionName) =>
            string.Equals(collectionName, AnnotationScales, System.StringComparison.OrdinalIgnoreCase) ? new ObjectContextCollection(database, AnnotationScales) : null;
    }
}
