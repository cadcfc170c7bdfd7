using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace TRNSport_AutoCAD.AutoCAD_TableDrawing
{
	/// <summary>
	/// The layouts of the active drawing, for the form's layout list (the template layout a sheet is cloned from).
	/// </summary>
	class LayoutList
	{
		/// <summary>
		/// Every paper space layout of the active drawing (all but Model), in the layout dictionary's order.
		/// </summary>
		public List<Layout> GetLayoutsPaperSpace()
		{
			List<Layout> layouts = new List<Layout>();
			Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
			Database db = doc.Database;
			using (Transaction tr = db.TransactionManager.StartTransaction())
			{
				DBDictionary lays = (DBDictionary)tr.GetObject(db.LayoutDictionaryId, OpenMode.ForRead);
				foreach (DBDictionaryEntry item in lays)
				{
					Layout layout = (Layout)tr.GetObject(item.Value, OpenMode.ForRead);
					if (!layout.ModelType)
						layouts.Add(layout);
				}
				tr.Commit();
			}
			return layouts;
		}
	}
}
