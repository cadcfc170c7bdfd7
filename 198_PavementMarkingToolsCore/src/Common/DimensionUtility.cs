/*
 * Collects the names of every multileader style in the active drawing's style dictionary into a
 * list the caller supplies. Entries are appended rather than replaced, so calling it twice on the
 * same list duplicates every name.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;

namespace Common
{
  public static class DimensionUtility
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

    public static void BuildLabelStyleList(ref List<string> styles)
    {
      using (Transaction tr = Database.TransactionManager.StartOpenCloseTransaction())
      {
        DBDictionary mld = (DBDictionary)tr.GetObject(Database.MLeaderStyleDictionaryId, OpenMode.ForRead);
        foreach (DBDictionaryEntry item in mld)
        {
          MLeaderStyle style = ((MLeaderStyle)tr.GetObject(item.Value, OpenMode.ForRead));
          styles.Add(style.Name);
        }
      }
    }
  }
}
