// Stand-in for the terrain engine's generated interop layer (namespace Bentley.TerrainModel.TerrainModelSwigWrapper),
// which the format wrappers import but whose members they do not call: only the namespace is stood in for.
namespace Bentley.TerrainModel.TerrainModelSwigWrapper
{
    internal static class NamespaceHolder
    {
    }
}
