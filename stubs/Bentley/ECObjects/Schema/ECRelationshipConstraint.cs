// Stand-in for the host's relationship end (Bentley.ECObjects.Schema.ECRelationshipConstraint).
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public partial class ECRelationshipConstraint : IECRelationshipConstraint
    {
        private readonly List<IECClass> classes = new List<IECClass>();
        private readonly List<IECInstance> attributes = new List<IECInstance>();

        public RelationshipCardinality Cardinality { get; set; } = new RelationshipCardinality(StandardCardinality.ZeroN);
        public bool IsPolymorphic { get; set; } = true;
        public string RoleLabel { get; set; }

        public void AddClass(IECClass ecClass)
        {
            if (!classes.Contains(ecClass))
                classes.Add(ecClass);
        }

        public IECRelationshipConstraintClass[] GetClasses()
        {
            return classes.Select(c => (IECRelationshipConstraintClass)new ConstraintClass(c)).ToArray();
        }

        public void ClearClasses()
        {
            classes.Clear();
        }

        public void SetCustomAttribute(IECInstance attribute)
        {
            attributes.RemoveAll(a => a.ClassDefinition.Name == attribute.ClassDefinition.Name);
            attributes.Add(attribute);
        }

        public IECInstance[] GetCustomAttributes()
        {
            return attributes.ToArray();
        }

        public IECInstance GetCustomAttributes(string attributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == attributeClassName);
        }

        private sealed class ConstraintClass : IECRelationshipConstraintClass
        {
            public ConstraintClass(IECClass ecClass)
            {
                Class = ecClass;
            }

            public IECClass Class { get; }
        }
    }
}
