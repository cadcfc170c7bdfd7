// Stand-in for Autodesk.AutoCAD.EditorInput.SelectedObject: one entity of a selection set.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public class SelectedObject
    {
        public SelectedObject(ObjectId id) { ObjectId = id; }
        public SelectedObject(ObjectId id, SelectionMethod method, System.IntPtr gsMarker) { ObjectId = id; }
        public ObjectId ObjectId { get; }
        /// <summary>
        /// Fixed PickPoint here; the library returns the given method.
        /// </summary>
        public SelectionMethod SelectionMethod => SelectionMethod.PickPoint;
    }
}
