// Stand-in for the host's by-level material (Bentley.DgnPlatformNET.LevelDefinitionMaterial): the stand-in's levels
// carry no material, so it reads as the empty name.
namespace Bentley.DgnPlatformNET
{
    public class LevelDefinitionMaterial
    {
        internal LevelDefinitionMaterial(string name)
        {
            Name = name ?? string.Empty;
        }

        internal string Name { get; }

        public override string ToString()
        {
            return Name;
        }
    }
}
