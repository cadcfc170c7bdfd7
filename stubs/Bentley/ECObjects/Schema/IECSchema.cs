// Stand-in for the host's EC schema (Bentley.ECObjects.Schema.IECSchema): a named, versioned set of classes.
namespace Bentley.ECObjects.Schema
{
    public interface IECSchema
    {
        string Name { get; }
        int VersionMajor { get; }
        int VersionMinor { get; }
        string NamespacePrefix { get; }

        void AddClass(IECClass ecClass);

        IECClass[] GetClasses();

        /// <summary>The class of that name; null when the schema has none.</summary>
        IECClass this[string className] { get; }
    }
}
