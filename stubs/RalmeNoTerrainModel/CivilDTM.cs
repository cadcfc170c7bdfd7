// Stand-in for the civil engine's terrain helpers (Bentley.RalmeNo.TerrainModel.CivilDTM): the members the parts call,
// done with 032's DTM (whose terrain work is native and cannot run here).
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.TerrainModel
{
    public static partial class CivilDTM
    {
        /// <summary>A copy of the terrain with every coordinate transformed; the terrain itself is left as it is.</summary>
        public static DTM GetTransformedDTM(DTM dtm, DTransform3d transform)
        {
            DTM copy = dtm.Clone();
            copy.Transform(transform);
            return copy;
        }

        /// <summary>The terrain's triangles as one mesh: the mesh chunks its enumerator gives, joined.</summary>
        public static PolyfaceHeader CreatePolyface(DTM dtm)
        {
            var meshes = new System.Collections.Generic.List<PolyfaceHeader>();
            using (var enumerator = new DTMMeshEnumerator(dtm))
                foreach (PolyfaceHeader mesh in enumerator)
                    meshes.Add(mesh);
            return PolyfaceHeader.CloneWithTVertexFixup(meshes);
        }

        /// <summary>Gives every feature of the terrain the user tag (the terrain's own edit).</summary>
        public static void SetUserTagForAllFeatures(DTM dtm, long userTag)
        {
            dtm.SetUserTagForAllFeatures(userTag);
        }

        /// <summary>Turns the terrain's loose points into point features of the user tag, at most the given number of points each.</summary>
        public static void ConvertPointsToPointFeatures(DTM dtm, long userTag, int maxPointsPerFeature)
        {
            dtm.ConvertPointsToPointFeatures(userTag, maxPointsPerFeature);
        }
    }
}
