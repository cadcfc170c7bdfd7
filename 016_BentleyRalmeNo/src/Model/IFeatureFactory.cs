/*
 * Makes a featurized entity from a given featurized entity.
 */
namespace Bentley.RalmeNo.Model
{
    public interface  IFeatureFactory
    {
        FeaturizedEntity CreateFeature(FeaturizedEntity entity);
    }
}
