// Stand-in for the host's analyzer of EC schemas (Bentley.ECObjects.Schema.ECSchemaAnalyzer): the relationship classes of
// the schemas and which of them a class takes part in, at the source or the target end (a class at an end also counts
// for the classes derived from it).
using System.Collections.Generic;
using System.Linq;

namespace Bentley.ECObjects.Schema
{
    public class ECSchemaAnalyzer
    {
        private readonly List<IECRelationshipClass> relationships = new List<IECRelationshipClass>();

        public ECSchemaAnalyzer(IEnumerable<IECSchema> schemas)
        {
            foreach (IECSchema schema in schemas)
                relationships.AddRange(schema.GetClasses().OfType<IECRelationshipClass>());
        }

        public IEnumerable<IECRelationshipClass> RelationshipClasses
        {
            get { return relationships; }
        }

        /// <summary>What the analysis knows of a class.</summary>
        public ECClassDescriptor GetClassDescriptor(IECClass ecClass)
        {
            return new ECClassDescriptor(ecClass, GetRelationships(ecClass));
        }

        /// <summary>The relationships the class takes part in, each directed from the class to its related end.</summary>
        public IList<DirectedRelationship> GetRelationships(IECClass ecClass)
        {
            List<DirectedRelationship> found = new List<DirectedRelationship>();
            foreach (IECRelationshipClass relationship in relationships)
            {
                if (relationship.Source.GetClasses().Any(c => ecClass.Is(c.Class)))
                    found.Add(new DirectedRelationship(relationship, RelatedInstanceDirection.Forward));
                if (relationship.Target.GetClasses().Any(c => ecClass.Is(c.Class)))
                    found.Add(new DirectedRelationship(relationship, RelatedInstanceDirection.Backward));
            }
            return found;
        }
    }
}
