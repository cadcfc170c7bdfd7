using Autodesk.AutoCAD.DatabaseServices;

namespace Common
{
    /// <summary>
    /// Xrecords on an entity's extension dictionary (the record StripingUtilityDWG.GetXrecordValues reads).
    /// </summary>
    public static class XDataUtility
    {
        /// <summary>
        /// Stores the values as the Xrecord named key in the entity's extension dictionary, which is made when
        /// the entity has none; an existing record of that name is replaced.
        /// </summary>
        public static void AddXrecord(ObjectId id, string key, ResultBuffer values)
        {
            using (Transaction tr = id.Database.TransactionManager.StartTransaction())
            {
                DBObject entity = tr.GetObject(id, OpenMode.ForWrite);
                if (entity.ExtensionDictionary.IsNull) entity.CreateExtensionDictionary();
                DBDictionary dictionary = (DBDictionary)tr.GetObject(entity.ExtensionDictionary, OpenMode.ForWrite);
                Xrecord record = new Xrecord { Data = values };
                dictionary.SetAt(key, record);
                tr.AddNewlyCreatedDBObject(record, true);
                tr.Commit();
            }
        }
    }
}
