/*
 * Appends the name of every layer in the active drawing's layer table to a caller-supplied list,
 * reading through an open-close transaction. Existing list entries are kept, so repeated calls add
 * duplicate names.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;

namespace Common
{
  public static class LevelUtility
  {

    public static Document Document
    {
      get
      {
        return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
      }
    }
    public static Database Database
    {
      get
      {
        return Document.Database;
      }
    }

    public static void DumpAllLevels()
    {
    }

    public static void BuilldLayerList(ref List<string> layers)
    {
      using (Transaction tr = Database.TransactionManager.StartOpenCloseTransaction())
      {
        LayerTable layerTable = tr.GetObject(Database.LayerTableId, OpenMode.ForRead) as LayerTable;
        foreach (ObjectId objectId in layerTable)
        {
          LayerTableRecord layerTableRecord = tr.GetObject(objectId, OpenMode.ForWrite) as LayerTableRecord;
          layers.Add(layerTableRecord.Name);
        }
      }
    }

  }
}
