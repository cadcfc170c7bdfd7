using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
    /// <summary>The model relationship info instance the relation keeps its link type, index and name on (the geometry model checks a relation has one).</summary>
    public abstract partial class QualifiedRelation
    {
        public ModelRelationshipInfoInstance ModelRelationship
        {
            get { return m_info; }
        }
    }
}
