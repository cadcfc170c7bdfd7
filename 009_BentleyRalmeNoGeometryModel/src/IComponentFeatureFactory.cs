/*
 * A feature factory that also creates components of type T.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;

    public interface IComponentFeatureFactory<T> : IFeatureFactory where T : GeometricComponent
    {
        T CreateComponent();
    }
}
