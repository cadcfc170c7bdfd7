/*
 * Callback type that receives a point array, an integer triangle array and caller state, and
 * returns a one-byte boolean.
 */
using System.Runtime.InteropServices;

using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET
    { 
    [return: MarshalAs (UnmanagedType.U1)] 
    public delegate bool TriangleMeshBrowsingDelegate (DPoint3d[] meshPoints, int[] meshTriangles, object userP); 
    }
