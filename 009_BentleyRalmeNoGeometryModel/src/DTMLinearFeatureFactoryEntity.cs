/*
 * An internal value type that pairs a model Entity with a terrain feature id and a feature type.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.TerrainModelNET;

    internal struct DTMLinearFeatureFactoryEntity
    {
        public Entity Entity;
        public DTMFeatureId FeatureID;
        public DTMFeatureType FeatureType;
    }
}
