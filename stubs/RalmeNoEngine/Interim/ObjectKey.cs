// Stand-in, until 017_BentleyRalmeNoObjects is built, for its Bentley.RalmeNo.Objects.ObjectKey (the key of an object in
// the engine's object space), which the SDK facade's Corridor takes from the persistence connection. When 017 is in
// All.sln, 010 references it and this file goes.
namespace Bentley.RalmeNo.Objects
{
    public abstract class ObjectKey
    {
    }
}
