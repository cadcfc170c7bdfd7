using System.Collections;
using System.Collections.Generic;

namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    /// The SurfaceTotals Class is used to access the total counts of active and inactive Triangles and Points in the surface.
    /// </summary>
    public partial class SurfaceTotals
    {
        /// <summary>
        /// Holds the surface pointer without owning it.
        /// </summary>
        unsafe private CIVdtmsrf* SurfacePointer;
        unsafe internal SurfaceTotals(CIVdtmsrf* surface)
        {
            this.SurfacePointer=surface;
        }

        /// <summary>The number of active (readonly) triangles in the dtm model.</summary>
        public int ActiveTriangles{ get { return GetValue(0); } }
        /// <summary>The number of inactive/deleted (readonly) triangles in the dtm model.</summary>
        public int DeletedTriangles { get { return GetValue(1); } }
        /// <summary>The number of active (readonly) random points in the dtm model.</summary>
        public int ActiveRandomPoints { get { return GetValue(2); } }
        /// <summary>The number of inactive/deleted (readonly) random points in the dtm model.</summary>
        public int DeletedRandomPoints { get { return GetValue(3); } }
        /// <summary>The number of active (readonly) break points in the dtm model.</summary>
        public int ActiveBreakPoints { get { return GetValue(4); } }
        /// <summary>The number of inactive/deleted (readonly) break points in the dtm model.</summary>
        public int DeletedBreakPoints { get { return GetValue(5); } }
        /// <summary>The number of active (readonly) inferred points in the dtm model.</summary>
        public int ActiveInferredPoints { get { return GetValue(6); } }
        /// <summary>The number of inactive/deleted (readonly) inferred points in the dtm model.</summary>
        public int DeletedInferredPoints { get { return GetValue(7); } }
        /// <summary>The number of active (readonly) contour points in the dtm model.</summary>
        public int ActiveContourPoints { get { return GetValue(8); } }
        /// <summary>The number of inactive/deleted (readonly) contour points in the dtm model.</summary>
        public int DeletedContourPoints { get { return GetValue(9); } }
        /// <summary>The number of active (readonly) interior voids points in the dtm model.</summary>
        public int ActiveInteriorPoints { get { return GetValue(10); } }
        /// <summary>The number of inactive/deleted (readonly) interior voids points in the dtm model.</summary>
        public int DeletedInteriorPoints { get { return GetValue(11); } }
        /// <summary>The number of active (readonly) exterior voids points in the dtm model.</summary>
        public int ActiveExteriorPoints { get { return GetValue(12); } }
        /// <summary>The number of inactive/deleted (readonly) exterior voids points in the dtm model.</summary>
        public int DeletedExteriorPoints { get { return GetValue(13); } }
        /// <summary>The number of active (readonly) random features in the dtm model.</summary>
        public int ActiveRandomFeatures { get { return GetValue(14); } }
        /// <summary>The number of inactive/deleted (readonly) random features in the dtm model.</summary>
        public int DeletedRandomFeatures { get { return GetValue(15); } }
        /// <summary>The number of active (readonly) break features in the dtm model.</summary>
        public int ActiveBreakFeatures { get { return GetValue(16); } }
        /// <summary>The number of inactive/deleted (readonly) break features in the dtm model.</summary>
        public int DeletedBreakFeatures { get { return GetValue(17); } }
        /// <summary>The number of active (readonly) contour features in the dtm model.</summary>
        public int ActiveContourFeatures { get { return GetValue(18); } }
        /// <summary>The number of inactive/deleted (readonly) contour features in the dtm model.</summary>
        public int DeletedContourFeatures { get { return GetValue(19); } }
        /// <summary>The number of active (readonly) interior voids features in the dtm model.</summary>
        public int ActiveInteriorFeatures { get { return GetValue(20); } }
        /// <summary>The number of inactive/deleted (readonly) interior voids features in the dtm model.</summary>
        public int DeletedInteriorFeatures { get { return GetValue(21); } }
        /// <summary>The number of active (readonly) exterior voids features in the dtm model.</summary>
        public int ActiveExteriorFeatures { get { return GetValue(22); } }
        /// <summary>The number of inactive/deleted (readonly) exterior voids features in the dtm model.</summary>
        public int DeletedExteriorFeatures { get { return GetValue(23); } }
        
        internal unsafe CIVdtmsrf* UnmanagedPointer { get { return SurfacePointer; } }
    }

    /// <summary>
    /// The Triangle Class is used to access the properties of a triangle in a digital terrain model.
    /// </summary>
    public class Triangle
    {
        /// <summary>
        /// Keeps the surface with the triangle since the triangle pointer alone is read within its
        /// surface.
        /// </summary>
        unsafe private CIVdtmsrf* SurfacePointer;
        unsafe private CIVdtmtin* TrianglePointer;
        
        unsafe internal Triangle(CIVdtmsrf* surface, CIVdtmtin* triangle)
        {
            this.SurfacePointer=surface;
            this.TrianglePointer=triangle;
        }

        internal unsafe CIVdtmsrf* UnmanagedSurfacePointer { get { return SurfacePointer; } }
        internal unsafe CIVdtmtin* UnmanagedTrianglePointer { get { return TrianglePointer; } }
    }

    /// <summary>
    /// The TriangleCollection class acts as a wrapper for an unmanged pointer to a list of triangles. 
    /// Use this class to iterate through the triangles, and retrieve the triangles within the triangle class.
    /// </summary>
    public partial class TriangleCollection : IEnumerable
    {
        unsafe private CIVdtmsrf* SurfacePointer;
        List<Triangle> Triangles;
        /// <summary>
        /// Rebuilds the triangle list from the engine on each walk.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            this.Update();
            return this.Triangles.GetEnumerator();
        }

        unsafe internal TriangleCollection(CIVdtmsrf* surface)
        {
            // The list is filled only when GetEnumerator is called.
            this.SurfacePointer=surface;
        }

        internal unsafe CIVdtmsrf* UnmanagedPointer { get { return SurfacePointer; } }
    }
}
