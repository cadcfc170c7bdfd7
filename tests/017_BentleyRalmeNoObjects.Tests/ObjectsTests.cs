/*
 * Tests of object-model helpers: relationship classes made by ECHelpers.CreateRelationship and
 * read back as directed relationships, a type filter for selections, case-insensitive renaming in
 * a named list, and inserting into a list of qualified references.
 */
using System;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace Bentley.RalmeNo.Objects.Tests
{
    public class RelationshipTests
    {
        /// <summary>
        /// Builds a relationship from Corridor (unbounded) to Template (Cardinality.One) with the
        /// given strength. Both classes join the schema before the relationship is added to it too.
        /// </summary>
        private static ECRelationshipClass Relationship(StrengthType strength)
        {
            var schema = new ECSchema("TestModel", 1, 0, "tm");
            var source = new ECClass("Corridor");
            var target = new ECClass("Template");
            schema.AddClass(source);
            schema.AddClass(target);
            ECRelationshipClass relationship = ECHelpers.CreateRelationship("Corridor_Templates", strength, source, Cardinality.Unbounded, new IECClass[] { target }, Cardinality.One);
            schema.AddClass(relationship);
            return relationship;
        }

        [Fact]
        public void CreatedRelationshipTakesItsEndsAndCardinalities()
        {
            ECRelationshipClass relationship = Relationship(StrengthType.Holding);
            Assert.Equal("Corridor", relationship.Source.GetClasses()[0].Class.Name);
            Assert.True(relationship.Source.Cardinality.IsUpperLimitUnbounded());
            Assert.False(relationship.Target.Cardinality.IsUpperLimitUnbounded());
            // Cardinality.One, as passed here, reads back with an upper limit but with a lower
            // limit of 0.
            Assert.Equal(0, relationship.Target.Cardinality.LowerLimit);
            Assert.Equal(StrengthType.Holding, relationship.Strength);
            // The constraint flags are set explicitly false, so the dependency checks read them.
            Assert.False(new DirectedRelationship(relationship, RelatedInstanceDirection.Forward).IsDependency());
        }

        [Fact]
        public void EmbeddingHoldsOnlyAlongItsStrengthDirection()
        {
            ECRelationshipClass relationship = Relationship(StrengthType.Embedding);
            var forward = new DirectedRelationship(relationship, RelatedInstanceDirection.Forward);
            // An embedding points from source to target: the forward direction embeds, its inverse
            // is embedded by, and embedding does not count as holding.
            Assert.True(DirectedRelationshipHelper.Embeds(forward));
            Assert.False(DirectedRelationshipHelper.Embeds(forward.ConstructInverse()));
            Assert.True(DirectedRelationshipHelper.IsEmbeddedBy(forward.ConstructInverse()));
            Assert.False(DirectedRelationshipHelper.Holds(forward));
        }
    }

    public class ObjectTypeFilterTests
    {
        private sealed class Criteria : ObjectSelectionCriteria
        {
            /// <summary>
            /// Exposes the protected IsValidType check so the test can call it.
            /// </summary>
            public bool Valid(Type type) { return IsValidType(type); }
        }

        [Fact]
        public void SelectionCriteriaTakeTheAddedTypesAndTheirSubtypes()
        {
            var criteria = new Criteria();
            criteria.AddType(typeof(Exception));
            // Adding the same type twice keeps one entry. Subtypes such as ArgumentException pass,
            // and unrelated types fail unless AcceptAnyType is set.
            criteria.AddType(typeof(Exception));
            Assert.Single(criteria.GetTypes());
            Assert.True(criteria.Valid(typeof(ArgumentException)));
            Assert.False(criteria.Valid(typeof(string)));
            criteria.AcceptAnyType = true;
            Assert.True(criteria.Valid(typeof(string)));
        }
    }

    public class NamedListTests
    {
        [Fact]
        public void RenameToATakenNameKeepsTheObject()
        {
            var list = new ArrayNamedList();
            list.Add("pipe", "Pipe1");
            list.Add("wall", "Wall1");
            // "WALL1" clashes with "Wall1", so names are compared without regard to case. The
            // rename throws, and the object stays under its old name.
            Assert.ThrowsAny<ArgumentException>(() => list.Rename("Pipe1", "WALL1"));
            Assert.Equal("pipe", list["Pipe1"]);
        }
    }

    public class QualifiedReferenceListTests
    {
        private sealed class Holder : IModelRelationshipInfoHolder
        {
            /// <summary>
            /// Each holder creates relationship info that points back at itself, so every reference
            /// starts with one.
            /// </summary>
            public Holder() { Info = new ModelRelationshipInfoInstance(this); }
            public ModelRelationshipInfoInstance Info { get; private set; }
            public void SetModelRelationshipInfo(ModelRelationshipInfoInstance info) { Info = info; }
        }

        [Fact]
        public void InsertedReferenceGetsItsOwnSlot()
        {
            var inner = new ArrayListWithProperties();
            // The list reaches its backing store through the delegate, which here always returns
            // the same inner list.
            var list = new QualifiedReferenceList(() => inner);
            var b = new QualifiedReference("b", new Holder());
            list.Add(new QualifiedReference("a", new Holder()));
            list.Add(b);
            // Inserting at the front shifts "b" from index 1 to index 2.
            list.Insert(0, new QualifiedReference("c", new Holder()));
            Assert.Equal(3, list.Count);
            Assert.Equal(2, list.IndexOf(b));
        }
    }
}
