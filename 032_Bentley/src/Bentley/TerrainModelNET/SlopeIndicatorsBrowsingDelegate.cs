/*
 * Callback type that receives one slope-indicator segment, its major flag and caller state, with
 * each bool marshalled as one byte.
 */
using System.Runtime.InteropServices;

using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET
    {
    [return: MarshalAs (UnmanagedType.U1)] 
    public delegate bool SlopeIndicatorsBrowsingDelegate ([MarshalAs (UnmanagedType.U1)] bool major, DPoint3d startPoint, DPoint3d endPoint, object oArg);
    }
