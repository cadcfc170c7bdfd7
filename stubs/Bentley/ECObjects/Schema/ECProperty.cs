// Stand-in for the host's EC property (Bentley.ECObjects.Schema.ECProperty).
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public class ECProperty : IECProperty
    {
        private readonly List<IECInstance> attributes = new List<IECInstance>();

        public ECProperty(string name, IECType type)
        {
            Name = name;
            Type = type;
            DisplayLabel = name;
        }

        public string Name { get; }
        public IECType Type { get; }
        public string DisplayLabel { get; set; }

        public Dictionary<string, object> ExtendedDataValueSetter { get; } = new Dictionary<string, object>();

        public void SetCustomAttribute(IECInstance attribute)
        {
            attributes.RemoveAll(a => a.ClassDefinition.Name == attribute.ClassDefinition.Name);
            attributes.Add(attribute);
        }

        public IECInstance GetCustomAttributes(string schemaName, string attributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == attributeClassName
                && (a.ClassDefinition.Schema == null || a.ClassDefinition.Schema.Name == schemaName));
        }

        public IECInstance GetCustomAttributes(IECClass attributeClass)
        {
            return attributeClass == null ? null : GetCustomAttributes(attributeClass.Name);
        }

        public IECInstance[] GetCustomAttributes()
        {
            return attributes.ToArray();
        }

        public IECInstance GetCustomAttributes(string attributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == attributeClassName);
        }
    }
}
