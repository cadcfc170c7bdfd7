using Bentley.RalmeNo.DomainModel;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The loader of the base civil model: the "Base" schema of the model's entities and rules and the content-management
    /// schema. The models built on it name it as the model they extend (ModelExtensionLoader).
    /// </summary>
    [ModelLoaderAttribute]
    public class CivilModelLoader : ModelLoader
    {
        private static CivilModelLoader s_instance;

        public static CivilModelLoader GetInstance()
        {
            if (s_instance == null)
                s_instance = new CivilModelLoader();
            return s_instance;
        }

        private CivilModelLoader()
            : base(new SchemaFactory(), new ContentManagementModel.EC.SchemaFactory())
        {
        }
    }
}
