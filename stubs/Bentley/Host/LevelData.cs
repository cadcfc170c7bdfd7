// Stand-in for a level of a design file in memory.
namespace Bentley.Host
{
    public sealed class LevelData
    {
        public int Id { get; set; }
        public string Name { get; set; }
    }
}
