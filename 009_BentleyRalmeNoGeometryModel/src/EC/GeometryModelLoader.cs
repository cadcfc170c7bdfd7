using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The loader of the geometry model: the "Geometry", "Geometry_ContentManagement", "ModelDetailing" and "MX" schemas,
    /// in that order (each later one names classes of the ones before). It extends the terrain filter model, so the civil,
    /// filter group and terrain filter models whose classes the Geometry schema's relationships name are loaded before it.
    /// </summary>
    [ModelExtensionLoaderAttribute(ModelName = typeof(TMGraphicalFiltersModel.EC.DTMFilterGroupModelModelLoader))]
    public class GeometryModelLoader : ModelLoader
    {
        private static GeometryModelLoader s_instance;

        public static GeometryModelLoader GetInstance()
        {
            if (s_instance == null)
                s_instance = new GeometryModelLoader();
            return s_instance;
        }

        private GeometryModelLoader()
            : base(new SchemaFactory(), new ContentManagement.EC.SchemaFactory(), new ModelDetailing.EC.SchemaFactory(), new MX.SchemaFactory())
        {
        }
    }
}
