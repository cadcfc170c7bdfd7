namespace Bentley.TerrainModelNET
{
    /// <summary>
    /// An edge of a mesh, by its two 1-based mesh point indices (Vertex1 the smaller).
    /// </summary>
    public struct MeshEdge
    {
        public MeshEdge(int vertex1, int vertex2)
        {
            Vertex1 = vertex1;
            Vertex2 = vertex2;
        }

        public int Vertex1 { get; }

        public int Vertex2 { get; }
    }
}
