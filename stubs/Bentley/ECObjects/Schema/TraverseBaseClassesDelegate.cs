// Stand-in for the host's visitor of base classes (Bentley.ECObjects.Schema.TraverseBaseClassesDelegate): true stops the walk.
namespace Bentley.ECObjects.Schema
{
    public delegate bool TraverseBaseClassesDelegate(IECClass ecClass, object arg);
}
