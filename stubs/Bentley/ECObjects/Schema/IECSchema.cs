// Stand-in for the host's EC schema (Bentley.ECObjects.Schema.IECSchema): a named, versioned set of classes.
namespace Bentley.ECObjects.Schema
{
    public interface IECSchema : System.Collections.Generic.IEnumerable<IECClass>
    {
        string Name { get; }
        int VersionMajor { get; }
        int VersionMinor { get; }
        string NamespacePrefix { get; }
        /// <summary>Name.MM.mm.</summary>
        string FullName { get; }
        IECSchema[] GetReferencedSchemas();
        void SetCustomAttribute(Bentley.ECObjects.Instance.IECInstance attribute);
        /// <summary>The custom attribute whose class has that name; null when none is set.</summary>
        Bentley.ECObjects.Instance.IECInstance GetCustomAttributes(string attributeClassName);

        void AddClass(IECClass ecClass);

        IECClass[] GetClasses();

        /// <summary>The class of that name; null when the schema has none.</summary>
        IECClass this[string className] { get; }
    }
}
