// Stand-in for the host's end of an EC relationship (Bentley.ECObjects.Schema.IECRelationshipConstraint): the classes
// allowed there, its cardinality and custom attributes.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public interface IECRelationshipConstraint
    {
        RelationshipCardinality Cardinality { get; set; }
        bool IsPolymorphic { get; set; }
        string RoleLabel { get; set; }
        void AddClass(IECClass ecClass);
        IECRelationshipConstraintClass[] GetClasses();
        void ClearClasses();
        void SetCustomAttribute(IECInstance attribute);
        IECInstance GetCustomAttributes(string attributeClassName);
        IECInstance[] GetCustomAttributes();
    }
}
