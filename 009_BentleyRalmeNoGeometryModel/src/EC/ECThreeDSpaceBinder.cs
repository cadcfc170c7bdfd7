/*
 * Registers ThreeDSpace as a concrete EC lightweight class under the geometric space class and
 * binds its relationships to the object. Single-object relationships, to the geometric model and
 * to the default DTM, go through GetObjectHolder and SetObjectHolder. The three collection
 * relationships, to DTM, scalable mesh and mesh surface entities, go through two delegates:
 * HasEnumerableHandler names them, and SetObjectEnumerableHandler stores on the ThreeDSpace the
 * list the framework hands in. Both delegate pairs are attached once, when Class is first read.
 */
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECThreeDSpaceBinder
        {
        private const String CLASS_ThreeDSpace = "ThreeDSpace";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<ThreeDSpace> (CLASS_ThreeDSpace,
                        ECGeometricSpaceBinder.Class, () => ThreeDSpace.Create ());

                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);

                    m_class.SetObjectEnumerableDelegates (SetObjectEnumerableHandler,
                        HasEnumerableHandler);
                    }
                return m_class;
                }
            }

        #endregion

        /// <summary>
        /// Only the forward direction of each named relationship stores the list. A backward
        /// direction or an unlisted name leaves the ThreeDSpace unchanged.
        /// </summary>
        private static void SetObjectEnumerableHandler(object instance, DirectedRelationship relation, 
            System.Collections.IList list)
            {
            ThreeDSpace sp = instance as ThreeDSpace;

            String name = relation.RelationshipClass.Name;
            if (name == "ThreeDSpace__DTMEntity")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    sp.DTMEntityList = list;
                    return;
                    }
                }
            else if (name == "ThreeDSpace__ScalableMeshEntity")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    sp.ScalableMeshEntityList = list;
                    return;
                    }
                }
            else if (name == "ThreeDSpace__MeshSurfaceEntity")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    sp.MeshSurfaceEntityList = list;
                    }
                }
            }

        /// <summary>
        /// Answers true for the same three names that SetObjectEnumerableHandler checks, in either
        /// direction, so the names in both methods must be kept in step.
        /// </summary>
        private static bool HasEnumerableHandler(DirectedRelationship relation)
            {
            if (relation.RelationshipClass.Name == "ThreeDSpace__DTMEntity")
                {
                return true;
                }
            else
            if (relation.RelationshipClass.Name == "ThreeDSpace__ScalableMeshEntity")
                {
                return true;
                }
            else
            if (relation.RelationshipClass.Name == "ThreeDSpace__MeshSurfaceEntity")
                {
                return true;
                }
            return false;
            }

        #region Object Binding

        /// <summary>
        /// Unknown relationship names give null.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder val = null;
            String relationshipName = relation.RelationshipClass.Name;
            if (relationshipName == "GeometricModel__ThreeDSpace")
                {
                return (instance as ThreeDSpace).GeometricModelHolder;
                }
            if (relationshipName == "ThreeDSpace__DTMEntity_Default")
                {
                return (instance as ThreeDSpace).DefaultDTMHolder;
                }
            return val;
            }

        /// <summary>
        /// Checks the same two names as GetObjectHolder; an unknown name changes nothing.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            String name = relation.RelationshipClass.Name;
            if ((name == "GeometricModel__ThreeDSpace"))
                {
                (instance as ThreeDSpace).GeometricModelHolder = holder;
                return;
                }
            if ((name == "ThreeDSpace__DTMEntity_Default"))
                {
                (instance as ThreeDSpace).DefaultDTMHolder = holder;
                }
            }
        #endregion
        }
    }
