// Stand-in for the host's class allowed at a relationship end (Bentley.ECObjects.Schema.IECRelationshipConstraintClass).
namespace Bentley.ECObjects.Schema
{
    public interface IECRelationshipConstraintClass
    {
        IECClass Class { get; }
    }
}
