// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline2d: an old-style 2D polyline. Its vertices are objects of
// their own (Vertex2d) owned by the polyline; enumerating the polyline gives their ids in order.
using System.Collections;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline2d : Curve, IEnumerable
    {
        public Polyline2d() { }

        /// <summary>Adds the vertex at the end; the polyline must be in a drawing.</summary>
        public ObjectId AppendVertex(Vertex2d vertexToAppend)
        {
            if (database == null) throw new Runtime.Exception(Runtime.ErrorStatus.NotInDatabase);
            RecordChange();
            return database.AddObject(vertexToAppend, this, null);
        }

        public IEnumerator GetEnumerator() => Owned.Select(o => o.ObjectId).ToList().GetEnumerator();
    }
}
