/*
 * Lazily builds and caches the lightweight EC class "ComplexPolygon", derived from the geometric
 * entity class. The class exposes the forward "ComplexPolygon__LinearEntity" relationship as the
 * polygon's LinearEntityList. That list is read and replaced whole through the object-list
 * delegates.
 */
using System.Collections;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECComplexPolygonBinder
        {
        #region Schema info

        private const string CLASS_ComplexPolygon = "ComplexPolygon";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
			        ModelLightweightClass cls = ModelLightweightClass.Create<ComplexPolygon>(CLASS_ComplexPolygon, ECClassBinder<ECGeometricEntityBinder>.Class, ComplexPolygon.Create);
                    
                    // setup delegates
			        cls.SetObjectListDelegates(SetObjectList, GetObjectList);

                    // The class is built in a local and cached only after its delegates are
                    // attached, so m_class holds a fully set-up class.
                    m_class = cls;
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Only the forward direction of "ComplexPolygon__LinearEntity" maps to a list; the
        /// backward direction and any other relationship return null. The instance must be a
        /// ComplexPolygon.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
            {
            IList ret = null;
            if (relation.RelationshipClass.Name == ("ComplexPolygon__LinearEntity") && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                ret = (instance as ComplexPolygon).LinearEntityList;

            return ret;
            }
        /// <summary>
        /// The list reference is replaced as a whole, not merged into the existing one; other
        /// relationships and directions are ignored.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
            {
            if (relation.RelationshipClass.Name == ("ComplexPolygon__LinearEntity") && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
                (instance as ComplexPolygon).LinearEntityList = list;
            }

        #endregion
        }
    }
