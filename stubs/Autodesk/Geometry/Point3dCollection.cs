// Stand-in for Autodesk.AutoCAD.Geometry.Point3dCollection: an ordered list of 3D points.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>
    /// Implements only IEnumerable and has no Dispose, unlike AutoCAD's Point3dCollection, which is
    /// disposable and also implements IList.
    /// </summary>
    public class Point3dCollection : IEnumerable
    {
        private readonly List<Point3d> items = new List<Point3d>();

        public Point3dCollection() { }
        public Point3dCollection(Point3d[] points) { items.AddRange(points); }

        public int Count => items.Count;
        public Point3d this[int index] { get => items[index]; set => items[index] = value; }

        public int Add(Point3d point) { items.Add(point); return items.Count - 1; }
        public void Insert(int index, Point3d point) => items.Insert(index, point);
        public void RemoveAt(int index) => items.RemoveAt(index);
        public void Clear() => items.Clear();
        public bool Contains(Point3d point) => items.Contains(point);
        public int IndexOf(Point3d point) => items.IndexOf(point);

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }
}
