// Stand-in for the host's EC relationship class (Bentley.ECObjects.Schema.ECRelationshipClass).
namespace Bentley.ECObjects.Schema
{
    public partial class ECRelationshipClass : ECClass, IECRelationshipClass
    {
        public ECRelationshipClass(string name)
            : base(name)
        {
        }

        public ECRelationshipClass(string name, IECRelationshipClass baseClass)
            : base(name)
        {
            if (baseClass != null)
                AddBaseClass(baseClass);
        }

        public StrengthType Strength { get; set; }
        public RelatedInstanceDirection StrengthDirection { get; set; } = RelatedInstanceDirection.Forward;
        public virtual IECRelationshipConstraint Source { get; } = new ECRelationshipConstraint();
        public virtual IECRelationshipConstraint Target { get; } = new ECRelationshipConstraint();
        public override Bentley.ECObjects.Instance.IECInstance CreateInstance() { return new Bentley.ECObjects.Instance.ECRelationshipInstance(this); }
    }
}
