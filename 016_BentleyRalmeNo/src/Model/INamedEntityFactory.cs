/*
 * Creates named entities and exposes a read-only suffix string.
 */
namespace Bentley.RalmeNo.Model
{
    public interface INamedEntityFactory
    {
        INamedEntity CreateEntity();

        string Suffix { get; }
    }
}
