/*
 * Builds the object node shown under a relationship node for one target of that relationship. It
 * passes the descriptor's target key to BaseObjectNode and keeps the relationship, the source key,
 * the descriptor and an undefined flag. The flag controls expansion, and the descriptor adds an
 * inconsistency color and the text of the other end.
 */
using static Bentley.RalmeNo.Objects.ECHelpers;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Color = System.Drawing.Color;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal class RelationshipToObjectNode : BaseObjectNode
    {
        DirectedRelationship m_relation;
        ObjectKey m_sourceKey;
        bool m_undefined;
        private Engine.RawRelationshipDescriptor m_descr;

        public RelationshipToObjectNode(IObjectSpace objectSpace, DirectedRelationship relation, Bentley.RalmeNo.Objects.Engine.RawRelationshipDescriptor descr, 
                                        ObjectKey sourceKey, RootNode rootNode, bool undefined) :
            base(rootNode, descr.TargetKey, objectSpace)
        {
            m_relation = relation;
            m_sourceKey = sourceKey;
            m_undefined = undefined;
            this.m_descr = descr;
        }

        /// <summary>
        /// A true value stops CanHaveChildren from querying relationships of the target.
        /// </summary>
        internal override bool IsUndefined
        {
            get
            {
                return m_undefined;
            }
        }

        /// <summary>
        /// Empty string when no descriptor is held.
        /// </summary>
        public string RelationshipPropertyString
        {
            get
            {
                if (this.m_descr != null)
                    return this.m_descr.RelationDescriptor.AssociatedStringOfOtherEnd;
                else
                    return string.Empty;
            }
        }

        /// <summary>
        /// DarkRed for an inconsistent descriptor takes priority over the integrity colors from the
        /// base class, and only while object checking is on.
        /// </summary>
        public override Color GetForegroundColor()
        {
            if (Parent.ParentControl != null && Parent.ParentControl.ShowObjectChecking && m_descr.IsInconsistent)
                return Color.DarkRed;

            return base.GetForegroundColor ();
        }
    }
}
