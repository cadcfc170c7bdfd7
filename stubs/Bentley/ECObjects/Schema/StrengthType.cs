// Stand-in for the host's strength of an EC relationship (Bentley.ECObjects.Schema.StrengthType): what the source does to
// its targets' lifetime.
namespace Bentley.ECObjects.Schema
{
    public enum StrengthType
    {
        Referencing = 0,
        Holding = 1,
        Embedding = 2,
    }
}
