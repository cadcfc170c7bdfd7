// Stand-in for the terrain assembly's native object the module class calls Bentley.j (name as found): an opaque native
// object the module class only points at.
namespace Bentley
{
    public struct j
    {
    }
}
