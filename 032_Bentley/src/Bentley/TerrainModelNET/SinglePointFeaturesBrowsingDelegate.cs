/*
 * Declares a stockpile kind and a callback that receives one point, its dynamic feature type and
 * caller state.
 */
using System.Runtime.InteropServices;

using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET
{
    public enum StockPileFeature
        {
        PointStockPile,
        AlignmentStockpile
        };
        
    /// <summary>
    /// The return value crosses to native code as a one-byte boolean.
    /// </summary>
    [return: MarshalAs (UnmanagedType.U1)]
    public delegate bool SinglePointFeaturesBrowsingDelegate (DTMDynamicFeatureType featureType, DPoint3d point, object oArg);
    }
