// Stand-in for Autodesk.Aec.PropertyData.DatabaseServices.PropertyDefinition: one property of a property-set
// definition; its default value is kept (as text) with the definition.
namespace Autodesk.Aec.PropertyData.DatabaseServices
{
    public class PropertyDefinition
    {
        private readonly PropertySetDefinition owner;

        internal PropertyDefinition(PropertySetDefinition owner, string name, DataType dataType)
        {
            this.owner = owner; Name = name; DataType = dataType;
        }

        public string Name { get; }
        public DataType DataType { get; }

        public object DefaultData
        {
            get => owner.GetDefault(Name);
            set => owner.SetDefault(Name, value?.ToString() ?? "");
        }
    }
}
