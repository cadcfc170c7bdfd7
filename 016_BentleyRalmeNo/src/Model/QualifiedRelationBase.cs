using System.Collections.Generic;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using ECO = Bentley.ECObjects.ECObjects;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Base of the qualified relations a component keeps to its entities (embedding, holding, referencing): the
    /// referenced entity, the link type that qualifies the relation, its index among the relations of that type and an
    /// optional name. Link type, index and name are stored as properties of the model relationship info instance, as
    /// TimeStampedInterest stores its tag and time.
    /// </summary>
    public abstract partial class QualifiedRelation : IModelRelationshipInfoHolder
    {
        const string PROP_LinkType = "LinkType";
        const string PROP_Index = "Index";
        const string PROP_Name = "Name";

        private ModelRelationshipInfoInstance m_info;
        private Entity m_referencedEntity;

        internal static void Register(IECSchema schema)
        {
            ModelRelationshipInfoClassHandle handle = ModelRelationshipInfoInstance.AddClass<QualifiedRelation>(schema);
            handle.AddProperty(PROP_LinkType, ECO.StringType);
            handle.AddProperty(PROP_Index, ECO.IntegerType);
            handle.AddProperty(PROP_Name, ECO.StringType);
        }

        protected QualifiedRelation()
        {
            m_info = new ModelRelationshipInfoInstance(this);
        }

        protected QualifiedRelation(Entity entity, string linkType, int index) : this()
        {
            m_referencedEntity = entity;
            m_info.AddProperty(PROP_LinkType, linkType ?? string.Empty);
            m_info.AddProperty(PROP_Index, index);
        }

        void IModelRelationshipInfoHolder.SetModelRelationshipInfo(ModelRelationshipInfoInstance info)
        {
            m_info = info;
        }

        ModelRelationshipInfoInstance IModelRelationshipInfoHolder.Info { get { return m_info; } }

        /// <summary>A double a derived relation keeps on its relationship info (0 when never written).</summary>
        protected double GetDoubleProperty(string accessString)
        {
            object val = m_info.GetProperty(accessString);
            return null == val ? 0d : (double)val;
        }

        protected void SetDoubleProperty(string accessString, double val)
        {
            m_info.AddProperty(accessString, val);
        }

        /// <summary>An integer a derived relation keeps on its relationship info (0 when never written).</summary>
        protected int GetIntProperty(string accessString)
        {
            object val = m_info.GetProperty(accessString);
            return null == val ? 0 : (int)val;
        }

        protected void SetIntProperty(string accessString, int val)
        {
            m_info.AddProperty(accessString, val);
        }

        /// <summary>The entity at the other end of the relation.</summary>
        public Entity ReferencedEntity
        {
            get { return m_referencedEntity; }
            internal set { m_referencedEntity = value; }
        }

        /// <summary>The component that keeps the relation.</summary>
        public Component ParentComponent { get; internal set; }

        /// <summary>The link type that qualifies the relation.</summary>
        public string Type
        {
            get { return m_info.GetProperty(PROP_LinkType) as string ?? string.Empty; }
        }

        /// <summary>The position of the relation among the relations of its link type.</summary>
        public int Index
        {
            get { object val = m_info.GetProperty(PROP_Index); return null == val ? 0 : (int)val; }
            internal set { m_info.AddProperty(PROP_Index, value); }
        }

        /// <summary>The relation's name (empty when none was given).</summary>
        public string Name
        {
            get { return m_info.GetProperty(PROP_Name) as string ?? string.Empty; }
        }

        public void SetName(string name)
        {
            m_info.AddProperty(PROP_Name, name ?? string.Empty);
        }

        /// <summary>The relations of the given link type, ordered by index.</summary>
        internal static List<QualifiedRelation> GetOrderedRelations(IEnumerable<QualifiedRelation> relations, string linkType)
        {
            var list = new List<QualifiedRelation>();
            foreach (QualifiedRelation relation in relations)
            {
                if (relation.Type == linkType)
                    list.Add(relation);
            }
            list.Sort(new QualifiedRelationComparer());
            return list;
        }
    }
}
