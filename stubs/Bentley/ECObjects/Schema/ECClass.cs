// Stand-in for the host's EC class (Bentley.ECObjects.Schema.ECClass).
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.Host.EC;

namespace Bentley.ECObjects.Schema
{
    public partial class ECClass : IECClass
    {
        private readonly List<IECProperty> properties = new List<IECProperty>();
        private readonly List<IECInstance> attributes = new List<IECInstance>();

        public ECClass(string name)
        {
            Name = name;
            DisplayLabel = name;
        }

        public string Name { get; }
        public string DisplayLabel { get; set; }
        public IECSchema Schema { get; internal set; }

        public void Add(IECProperty property)
        {
            properties.Add(property);
            ECPropertyMembers.SetOwner(property, this);
        }

        public IECProperty this[string propertyName]
        {
            get { return properties.Find(p => p.Name == propertyName); }
        }

        public void SetCustomAttribute(IECInstance attribute)
        {
            attributes.RemoveAll(a => a.ClassDefinition.Name == attribute.ClassDefinition.Name);
            attributes.Add(attribute);
        }

        public IECInstance GetCustomAttributes(string attributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == attributeClassName);
        }

        public virtual IECInstance CreateInstance()
        {
            return new HostECInstance(this);
        }

        public IEnumerator<IECProperty> GetEnumerator()
        {
            return properties.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
