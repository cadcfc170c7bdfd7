// Stand-in for Autodesk.Aec.PropertyData.DatabaseServices.PropertyDataServices: the property sets attached to a
// drawing object (kept in its extension dictionary, one entry a set).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Aec.PropertyData.DatabaseServices
{
    public static class PropertyDataServices
    {
        public static ObjectIdCollection GetPropertySets(Autodesk.AutoCAD.DatabaseServices.DBObject dbObject)
        {
            var ids = new ObjectIdCollection();
            if (dbObject.ExtensionDictionary.IsNull) return ids;
            var dict = (DBDictionary)dbObject.ExtensionDictionary.GetObject(OpenMode.ForRead);
            foreach (DBDictionaryEntry e in dict)
                if (e.Value.GetObject(OpenMode.ForRead) is PropertySet) ids.Add(e.Value);
            return ids;
        }

        /// <summary>Attaches a set of the definition (empty values) to the object.</summary>
        public static void AddPropertySet(Autodesk.AutoCAD.DatabaseServices.DBObject dbObject, ObjectId propertySetDefinitionId)
        {
            dbObject.CreateExtensionDictionary();
            var dict = (DBDictionary)dbObject.ExtensionDictionary.GetObject(OpenMode.ForWrite);
            dict.SetAt("AEC_PROPERTY_SET_" + propertySetDefinitionId.Handle, new PropertySet { PropertySetDefinition = propertySetDefinitionId });
        }
    }
}
