using System;
using System.Collections.Generic;
using by = Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
	/// <summary>
	/// QualifiedRelationEmbeddingComparer
	/// </summary>
	class QualifiedRelationEmbeddingComparer : QualifiedRelationComparer, IComparer<QualifiedRelationEmbedding>
	{
		/// <summary>
		/// Hides the base Compare so sorting typed lists uses this overload, and ordering stays by
		/// Index alone.
		/// </summary>
		public new int Compare(QualifiedRelationEmbedding r1, QualifiedRelationEmbedding r2)
		{
			return base.Compare(r1, r2);
		}
	}

	/// <summary>
	/// QualifiedRelationHoldingComparer
	/// </summary>
	class QualifiedRelationHoldingComparer : QualifiedRelationComparer, IComparer<QualifiedRelationHolding>
	{
		public new int Compare(QualifiedRelationHolding r1, QualifiedRelationHolding r2)
		{
			return base.Compare(r1, r2);
		}
	}

	/// <summary>
	/// QualifiedRelationReferencingComparer
	/// </summary>
	class QualifiedRelationReferencingComparer : QualifiedRelationComparer, IComparer<QualifiedRelationReferencing>
	{
		public new int Compare(QualifiedRelationReferencing r1, QualifiedRelationReferencing r2)
		{
			return base.Compare(r1, r2);
		}
	}

	/// <summary>
	/// QualifiedRelationComparer
	/// </summary>
	class QualifiedRelationComparer : IComparer<QualifiedRelation>
    {
		/// <summary>
		/// Orders relations by ascending Index; equal indices compare as 0, so their relative order
		/// depends on the sort used. For example, Index 2 against Index 5 gives -1.
		/// </summary>
		public int Compare(QualifiedRelation r1, QualifiedRelation r2)
		{
			if (r1.Index < r2.Index)
			{
				return -1;
			}
			else if (r1.Index > r2.Index)
			{
				return 1;
			}
			else
				return 0;
		}
	}

	/// <summary>
	/// Class for qualified relation holding
	/// This is a class to encapsulate the placeholder for the ECRelationship
	/// This shouldn't be used other than internally by Model.dll
	/// </summary>
	public class QualifiedRelationHolding : QualifiedRelation
	{
        /// <summary>
        /// Register QualifiedRelationHolding with schema
        /// </summary>
        /// <param name="schema">The schema the class should belong to</param>
		internal static void Register(Bentley.ECObjects.Schema.IECSchema schema)
		{
			by::ModelRelationshipInfoInstance.AddClass<QualifiedRelationHolding>(schema, delegate() { return new QualifiedRelationHolding(); });
		}

        /// <summary>
        /// Create
        /// </summary>
        private QualifiedRelationHolding()
			: base()
		{
		}

		/// <summary>
		/// The index fixes this relation's position when relations are sorted with the comparers
		/// above.
		/// </summary>
		internal QualifiedRelationHolding(Entity entity, string linkType, int index)
			: base(entity, linkType, index)
		{
		}
	}

	/// <summary>
	/// Class for qualified relation embedding
	/// This is a class to encapsulate the placeholder for the ECRelationship
	/// This shouldn't be used other than internally by Model.dll
	/// </summary>
	public class QualifiedRelationEmbedding : QualifiedRelation
	{
        /// <summary>
        /// Register QualifiedRelationEmbedding with schema
        /// </summary>
        /// <param name="schema">The schema the class should belong to</param>
		internal static void Register(Bentley.ECObjects.Schema.IECSchema schema)
		{
			by::ModelRelationshipInfoInstance.AddClass<QualifiedRelationEmbedding>(schema, delegate() { return new QualifiedRelationEmbedding(); });
		}

        /// <summary>
        /// Create 
        /// </summary>
        protected QualifiedRelationEmbedding()
			: base()
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		protected internal QualifiedRelationEmbedding(Entity entity, string linkType, int index)
			: base(entity, linkType, index)
		{
		}
	}

	/// <summary>
	/// Class for qualified relation referencing
	/// This is a class to encapsulate the placeholder for the ECRelationship
	/// This shouldn't be used other than internally by Model.dll
	/// </summary>
	public class QualifiedRelationReferencing : QualifiedRelation
	{

        /// <summary>
        /// Register QualifiedRelationReferencing with schema
        /// </summary>
        /// <param name="schema">The schema the class should belong to</param>
		internal static void Register(Bentley.ECObjects.Schema.IECSchema schema)
		{
			by::ModelRelationshipInfoInstance.AddClass<QualifiedRelationReferencing>(schema, delegate() { return new QualifiedRelationReferencing(); });
		}

        /// <summary>
        /// Constructor
        /// </summary>
        private QualifiedRelationReferencing()
			: base()
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		protected internal QualifiedRelationReferencing(Entity entity, string linkType, int index)
			: base(entity, linkType, index)
		{
		}
	}
}
