// Stand-in for the host's EC schema (Bentley.ECObjects.Schema.ECSchema).
using System.Collections.Generic;

namespace Bentley.ECObjects.Schema
{
    public partial class ECSchema : IECSchema
    {
        private readonly List<IECClass> classes = new List<IECClass>();

        public ECSchema(string name, int versionMajor, int versionMinor, string namespacePrefix)
        {
            Name = name;
            VersionMajor = versionMajor;
            VersionMinor = versionMinor;
            NamespacePrefix = namespacePrefix;
        }

        public string Name { get; }
        public int VersionMajor { get; }
        public int VersionMinor { get; }
        public string NamespacePrefix { get; }

        public virtual void AddClass(IECClass ecClass)
        {
            classes.Add(ecClass);
            ECClass own = ecClass as ECClass;
            if (own != null)
                own.Schema = this;
        }

        private readonly List<IECSchema> references = new List<IECSchema>();
        private readonly List<Bentley.ECObjects.Instance.IECInstance> attributes = new List<Bentley.ECObjects.Instance.IECInstance>();

        public string FullName
        {
            get { return ECObjects.FormatFullSchemaName(Name, VersionMajor, VersionMinor); }
        }

        public void AddReferencedSchema(IECSchema schema)
        {
            if (!references.Contains(schema))
                references.Add(schema);
        }

        public IECSchema[] GetReferencedSchemas()
        {
            return references.ToArray();
        }

        public void SetCustomAttribute(Bentley.ECObjects.Instance.IECInstance attribute)
        {
            attributes.RemoveAll(a => a.ClassDefinition.Name == attribute.ClassDefinition.Name);
            attributes.Add(attribute);
        }

        public Bentley.ECObjects.Instance.IECInstance GetCustomAttributes(string attributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == attributeClassName);
        }

        /// <summary>The class of that name; null when the schema has none.</summary>
        public IECClass GetClass(string className)
        {
            return this[className];
        }

        public IEnumerator<IECClass> GetEnumerator()
        {
            return classes.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public IECClass[] GetClasses()
        {
            return classes.ToArray();
        }

        public IECClass this[string className]
        {
            get { return classes.Find(c => c.Name == className); }
        }
    }
}
