// Stand-in for the host's visitor of derived classes (Bentley.ECObjects.Schema.TraverseDerivedClassesDelegate): true stops the walk.
namespace Bentley.ECObjects.Schema
{
    public delegate bool TraverseDerivedClassesDelegate(IECClass ecClass, object arg);
}
