/*
 * Builds the tree node for one relationship of a source object. The node keeps the source key and
 * the directed relationship and asks the engine object space for descriptors whenever it checks
 * for or lists children, yielding one RelationshipToObjectNode per target. Its direction decides
 * the icon, and when icons are hidden it decides a text prefix.
 */
using System.Collections.Generic;
using static Bentley.RalmeNo.Objects.ECHelpers;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Color = System.Drawing.Color;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal class RelationShipNode : NavigationNode
    {
        DirectedRelationship m_relation;
        ObjectKey m_objectKey;
        public string ErrorMessage { get; private set; }

        private string m_relationshipName = "";

        public RelationShipNode(IObjectSpace objectSpace, ObjectKey relkey, DirectedRelationship relation, RootNode rootNode) :
            base(rootNode, objectSpace)
        {
            m_objectKey = relkey;
            m_relation = relation;
            m_relationshipName = relation.RelationshipClass.Name;
        }

        /// <summary>
        /// Counts descriptors but stops at two, so a check for any children does not enumerate
        /// every relationship instance.
        /// </summary>
        private int ChildrenCountToTwo
        {
            get
            {
                var relations = EngineObjectSpace.GetRelationshipDescriptors(m_objectKey, m_relation);
                int count = 0;
                foreach (var relation in relations)
                {
                    ++count;
                    if (count > 1)
                        break;
                }

                return count;
            }
        }

        public override bool CanHaveChildren()
        {
            return ChildrenCountToTwo > 0;
        }

        /// <summary>
        /// Each descriptor becomes a target node, and a target whose key is unresolved is passed in
        /// as undefined.
        /// </summary>
        public override IEnumerable<NavigationNode> GetChildren()
        {
            var relations = EngineObjectSpace.GetRelationshipDescriptors(m_objectKey, m_relation);
            {
                foreach (var relation in relations)
                {
                    yield return new RelationshipToObjectNode(ObjectSpace, this.m_relation, relation,
                        this.m_objectKey, Parent, relation.TargetKey.IsUnresolved);
                }

            }
        }

        public override ObjectKey GetKey()
        {
            return m_objectKey;
        }

        public override string GetName()
        {
            return m_relationshipName;
        }

        /// <summary>
        /// With icons hidden the name is wrapped in angle brackets, and backward relationships get
        /// a "[BACKWARD]" prefix because no icon shows the direction.
        /// </summary>
        public override string GetDisplayName()
        {
            var name =m_relationshipName ;
            if (!Parent.ParentControl.ShowTreeImages)
            {
                name = "<" + m_relationshipName + ">";
            
                if (this.m_relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    name = "[BACKWARD] " + name;
            }

            return name;
        }

        public override Color GetForegroundColor()
        {
            return Color.MidnightBlue;
        }

        /// <summary>
        /// Backward relationships map to RelationShipDirect and all others to RelationShipReverse.
        /// </summary>
        public override int GetImageIndex()
        {
            if (this.m_relation.RelatedDirection == RelatedInstanceDirection.Backward)
                return (int)NavigationNodeImageIndex.RelationShipDirect;
            else
                return (int)NavigationNodeImageIndex.RelationShipReverse;
        }
    }
}
