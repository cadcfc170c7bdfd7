/*
 * Registers the PointGroup schema class under the point featurized entity class and connects two
 * list relationships to it. The Class getter creates the class on its first read with
 * PointGroup.Create as the factory, then installs the list delegates. Each relationship is
 * accepted in only one direction. DTMEntityByElementsRule__PointGroup is read backward, from the
 * group to the rules that use it, and PointGroup__PointEntities is read forward, to the group's
 * points.
 */
using System.Collections;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Supplies EC binding and persistence for <see cref="PointGroup"/>.
    /// </summary>
    public class ECPointGroupBinder
        {
        #region STATIC

        private const string CLASS_PointGroup = "PointGroup"; // EC Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is configured only on the first read and cached afterwards.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<PointGroup>(CLASS_PointGroup, ECPointFeaturizedEntityBinder.Class, PointGroup.Create);

                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Returns null whenever the name or the direction does not match.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
            {
            IList rslt = null;
            switch (relation.RelationshipClass.Name)
                {
                // Backward only: the group is the target of this relationship, so the list holds
                // the rule side, DTMPropertiesLink.
                case "DTMEntityByElementsRule__PointGroup":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        {
                        rslt = (instance as PointGroup).DTMPropertiesLink;
                        }
                    break;

                // Forward only: the group is the source, and the list is its points, PointList.
                case "PointGroup__PointEntities":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        rslt = (instance as PointGroup).PointList;
                        }
                    break;
                }
            return rslt;
            }

        /// <summary>
        /// Assigns the list under the same name and direction pairs as GetObjectList, and changes
        /// nothing in any other case.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "DTMEntityByElementsRule__PointGroup":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        {
                        (instance as PointGroup).DTMPropertiesLink = list;
                        }
                    break;

                case "PointGroup__PointEntities":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        (instance as PointGroup).PointList = list;
                        }
                    break;
                }
            }
        #endregion
        }
    }
