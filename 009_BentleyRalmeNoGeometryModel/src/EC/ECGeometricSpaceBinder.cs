using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// ECGeometricSpaceBinder is a class that implements mapping between the lightweight representation
    /// of ECGeometricSpace and its representation in our .NET model. 
    /// </summary>
    public class ECGeometricSpaceBinder
    {
        #region Property binder code
        /// <summary>
        /// This name must match the schema class name.
        /// </summary>
        private const string    CLASS_GeometricSpace                = "GeometricSpace";
        #endregion

        #region Lightweight Class implementation
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Get this instance of the class binder for the GeometricSpace class
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Lazy instantiation
                if (null == m_class)
                {
                    // The class is abstract, so no factory is given and no GeometricSpace is
                    // created directly. Derived space classes supply their own factories.
                    m_class = ModelLightweightClass.CreateAbstract<GeometricSpace>(CLASS_GeometricSpace, ECClassBinder<ECEntityBinder>.Class);
                    ModelLightweightClass modelLightweightClass = m_class;
                    // Marks the class with the model attribute through the shared helper.
                    ECHelpers.SetClassIsModelAttribute(modelLightweightClass);

                    // Set up the binding delegates
                    HasEnumerableDelegateForRelationDelegate hasEnumerableHandler   = new HasEnumerableDelegateForRelationDelegate (HasEnumerableHandler);
                    // The entity relationship is served as an enumeration rather than through a
                    // holder or a list. HasEnumerableHandler reports which relationships this
                    // applies to.
                    SetObjectEnumerableDelegate objectEnumerableHandler             = new SetObjectEnumerableDelegate (SetObjectEnumerableHandler);
                    modelLightweightClass.SetObjectEnumerableDelegates (objectEnumerableHandler, hasEnumerableHandler);

                    // There are no properties (other than Name) that need to be defined yet, since this is a
                    // placeholder class that currently does nothing more than define the IGeometricEntity
                    // relationship to the GeometricSpace class.
                }
                return m_class;
            }
        }
        #endregion

        /// <summary>
        /// Handler for setting an enumeration of object instances
        /// </summary>
        /// <param name="instance">the target object instance</param>
        /// <param name="relation">the relationship</param>
        /// <param name="list">the enumerable IList of instances</param>
        private static void SetObjectEnumerableHandler (object instance, DirectedRelationship relation, IList list)
        {
            // The instance must be a GeometricSpace. A null cast would throw when the forward list
            // is stored.
            GeometricSpace geometricSpace = instance as GeometricSpace;
            if (relation.RelationshipClass.Name == "GeometricSpace__GeometricEntity")
            {
                // A backward list is ignored, so only the space's own entities are restored.
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    geometricSpace.GeometricEntityList = list;
            }
        }

        /// <summary>
        /// Handler for determining if there is an enumeration of object instances for a given relationship
        /// </summary>
        /// <param name="relation">the relation</param>
        /// <returns>true if so</returns>       
        private static bool HasEnumerableHandler (DirectedRelationship relation)
        {
            // This returns true for both directions, while SetObjectEnumerableHandler stores only
            // the forward one.
            if (relation.RelationshipClass.Name == "GeometricSpace__GeometricEntity")
                return true;

            return false;
        }
    }
    
}
