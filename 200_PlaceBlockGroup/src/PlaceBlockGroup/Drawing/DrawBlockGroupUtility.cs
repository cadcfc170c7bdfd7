using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace PlaceBlockGroup.Drawing
{
    public static class DrawBlockGroupUtility
    {
        /// <summary>
        /// Name match ignores case; returns the first alignment whose name matches, or null when
        /// none does or the drawing has none.
        /// </summary>
        public static Alignment GetAlignmentByName( string alignmentName )
        {
            Alignment result = null;
            using (Transaction transaction = Active.Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignments = CivilApplication.ActiveDocument.GetAlignmentIds();

                foreach (ObjectId alignmentId in alignments)
                {
                    var alignent = (Alignment) transaction.GetObject(alignmentId, OpenMode.ForRead);

                    if (alignmentName.ToLower().Equals(alignent.Name.ToLower()))
                    {
                        result = alignent;
                        break;
                    }
                }

                // The returned alignment was opened inside this transaction, so callers reading it
                // afterwards rely on it staying usable once the transaction ends.
                transaction.Commit();
            }

            return result;
        }
    }
}
