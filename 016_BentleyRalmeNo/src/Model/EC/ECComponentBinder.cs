/*
 * Binds the abstract Component class into the EC schema. DoCreateClass registers it under the name
 * from ClassName, with the featurized entity binder's class as base and a factory for a private
 * placeholder subclass. SetupClass then wires four static delegates that map relationship class
 * names to the component's rule list and its three qualified relation lists. For any unmatched
 * relationship name, or any direction other than Forward, the getters return null and the setters
 * change nothing.
 */
using System.IO;
using System.Collections.Generic;
using System.Collections;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.CadSystem;


namespace Bentley.RalmeNo.Model.EC
{
    #region class ECComponentBinder

    /// <summary>
    /// Component EC binder singleton
    /// </summary>
    public class ECComponentBinder : ECClassBinder<ECComponentBinder>
    {
        private const string CLASS_Component = "Component";
        protected override string ClassName
        {
            get { return CLASS_Component; }
        }


        /// <summary>
        /// This implementation provides the creation of the EC class for components
        /// </summary>
        protected override void DoCreateClass()
        {
            // Component is abstract and cannot be instantiated, so the factory passed here builds
            // UnknownSubstitute instead.
            base.CreateAbstractClass<Component, UnknownSubstitute>(ECClassBinder<ECFeaturizedEntityBinder>.Class, () => UnknownSubstitute.Create());
        }


        /// <summary>
        /// This implementation sets up the rule list and the qualified relation lists
        /// </summary>
        /// <param name="lwClass"></param>
        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            // Plain lists serve the single rule relationship, and lists with properties serve the
            // three qualified entity relationships.
            lwClass.SetObjectListDelegates(SetObjectList, GetObjectList);
            lwClass.SetObjectListWithPropertiesDelegates(SetObjectListWithProperties, GetObjectListWithProperties);
        }
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList list = null;
            // Only Component__EnhancedRule read in the Forward direction maps to RulesList. For
            // example, the same relationship read backward returns null.
            if (relation.RelationshipClass.Name == "Component__EnhancedRule" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                list = ((Component)instance).RulesList;
            return list;
        }

        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            if (relation.RelationshipClass.Name == "Component__EnhancedRule" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                ((Component)instance).RulesList = list;
        }

        /// <summary>
        /// Each of the three relationship names selects one qualified relation list. An unknown
        /// name falls through the switch and returns null.
        /// </summary>
        private static IListWithProperties GetObjectListWithProperties(object instance, DirectedRelationship relation)
        {
            IListWithProperties list = null;
            switch (relation.RelationshipClass.Name)
            {
                case "Component__Entity_Embedding":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        list = ((Component)instance).QualifiedRelationListEmbedding;
                    break;
                case "Component__Entity_Holding":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        list = ((Component)instance).QualifiedRelationListHolding;
                    break;
                case "Component__Entity_Referencing":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        list = ((Component)instance).QualifiedRelationListReferencing;
                    break;
            }
            return list;
        }
        /// <summary>
        /// This setter mirrors the getter. The list is assigned only for a known name in the
        /// Forward direction; otherwise it is ignored.
        /// </summary>
        private static void SetObjectListWithProperties(object instance, DirectedRelationship relation, IListWithProperties list)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "Component__Entity_Embedding":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((Component)instance).QualifiedRelationListEmbedding = list;
                    break;
                case "Component__Entity_Holding":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((Component)instance).QualifiedRelationListHolding = list;
                    break;
                case "Component__Entity_Referencing":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((Component)instance).QualifiedRelationListReferencing = list;
                    break;
            }
        }

        /// <summary>
        /// Private concrete subclass that lets the EC factory create an instance for the abstract
        /// Component class.
        /// </summary>
        sealed private class UnknownSubstitute : Component
        {
            internal UnknownSubstitute() : base(false) { }
            static internal UnknownSubstitute Create()
            {
                return new UnknownSubstitute();
            }
            /// <summary>
            /// The override is empty, so switching references does nothing for the placeholder.
            /// </summary>
            protected override void SwitchReferences(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate)
            { }
        }
    }
    #endregion
}
