// Stand-in for the host's EC relationship class (Bentley.ECObjects.Schema.IECRelationshipClass): a class whose instances
// relate a source instance to a target instance, with a strength and the direction it applies in.
namespace Bentley.ECObjects.Schema
{
    public interface IECRelationshipClass : IECClass
    {
        StrengthType Strength { get; set; }
        RelatedInstanceDirection StrengthDirection { get; set; }
        IECRelationshipConstraint Source { get; }
        IECRelationshipConstraint Target { get; }
    }
}
