using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace PlaceBlockGroup.Drawing
{
    public static class DrawBlockGroupUtility
    {
        /// <summary>
        /// Name match ignores case; returns the first alignment whose name matches, or null when
        /// none does or the drawing has none. The alignment is opened for read outside any
        /// transaction, so the caller disposes it to close it.
        /// </summary>
        public static Alignment GetAlignmentByName( string alignmentName )
        {
            Alignment result = null;
            ObjectId resultId = ObjectId.Null;
            using (Transaction transaction = Active.Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignments = CivilApplication.ActiveDocument.GetAlignmentIds();

                foreach (ObjectId alignmentId in alignments)
                {
                    var alignent = (Alignment) transaction.GetObject(alignmentId, OpenMode.ForRead);

                    if (alignmentName.ToLower().Equals(alignent.Name.ToLower()))
                    {
                        resultId = alignmentId;
                        break;
                    }
                }

                transaction.Commit();
            }

            // Objects of the committed transaction are closed, so the alignment is opened again
            // for read outside it.
            if (!resultId.IsNull)
                result = (Alignment) resultId.Open(OpenMode.ForRead);

            return result;
        }
    }
}
