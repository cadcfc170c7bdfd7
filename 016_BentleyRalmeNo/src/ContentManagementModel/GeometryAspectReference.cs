using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using ECO = Bentley.ECObjects.ECObjects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// The reference of application object settings to one of their geometry aspects, qualified by a tag (the use the
    /// aspect is for). The tag is stored on the model relationship info instance.
    /// </summary>
    public class GeometryAspectReference : IModelRelationshipInfoHolder
    {
        const string PROP_Tag = "Tag";

        private ModelRelationshipInfoInstance m_info;

        internal static void Register(IECSchema schema)
        {
            ModelRelationshipInfoClassHandle handle = ModelRelationshipInfoInstance.AddClass<GeometryAspectReference>(schema, () => new GeometryAspectReference());
            handle.AddProperty(PROP_Tag, ECO.StringType);
        }

        public GeometryAspectReference()
        {
            m_info = new ModelRelationshipInfoInstance(this);
        }

        void IModelRelationshipInfoHolder.SetModelRelationshipInfo(ModelRelationshipInfoInstance info)
        {
            m_info = info;
        }

        ModelRelationshipInfoInstance IModelRelationshipInfoHolder.Info { get { return m_info; } }

        public string Tag
        {
            get { return m_info.GetProperty(PROP_Tag) as string; }
            set { m_info.AddProperty(PROP_Tag, value ?? string.Empty); }
        }

        public GeometryAspect ReferencedObject { get; set; }
    }
}
