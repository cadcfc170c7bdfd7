// Stand-in for the host's EC schema (Bentley.ECObjects.Schema.ECSchema).
using System.Collections.Generic;

namespace Bentley.ECObjects.Schema
{
    public class ECSchema : IECSchema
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
