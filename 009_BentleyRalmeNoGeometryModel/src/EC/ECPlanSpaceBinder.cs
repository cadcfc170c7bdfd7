using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds PlanSpace as a concrete lightweight class below the two-dimensional space class. It
    /// exposes holders for the imported entities and for the owning model.
    /// </summary>
    public class ECPlanSpaceBinder
    {
        #region ECPlanSpace
        private static ModelLightweightClass m_class;

        // Class name
        private const string    CLASS_PlanSpace                     = "PlanSpace";
        
        /// <summary>
        /// Get this instance of the class binder for the PlanSpace class
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Lazy instantiation
                if (null == m_class)
                {
                    // The factory lets the framework create empty PlanSpace instances when
                    // restoring.
                    m_class = ModelLightweightClass.Create<PlanSpace>(CLASS_PlanSpace, ECTwoDSpaceBinder.Class, ()=>PlanSpace.Create());
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }

        
        #region Get/Set handlers for object instances (through object references)
        /// <summary>
        ///  get the object instance for a given relationship
        /// </summary>
        /// <param name="instance">the target object instance</param>
        /// <param name="relation">the relationship</param>
        /// <returns>An IObjectHolder subobject, if it maintains one</returns>        
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;

            // GeometricModel__PlanSpace is also handled by ECGeometricModelBinder. From this side
            // it yields the owning model, and from the model side it yields the plan space.
            switch (relation.RelationshipClass.Name)
            {
                case "PlanSpace__ImportedEntities":
                    return (instance as PlanSpace).ImportedEntitiesHolder;

                case "GeometricModel__PlanSpace":
                    return (instance as PlanSpace).GeometricModelHolder;
            }

            // Other relationship names get no holder.
            return holder;
        }

        /// <summary>
        /// Set the object instance for a given relationship
        /// </summary>
        /// <param name="instance">the target object instance</param>
        /// <param name="relation">the relationship</param>
        /// <param name="holder">the new IObjectHolder subobject</param>        
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // This mirrors GetObjectHolder, so both relationships restore into the holders they
            // are read from. Unknown names are ignored.
            switch (relation.RelationshipClass.Name)
            {
                case "PlanSpace__ImportedEntities":
                    (instance as PlanSpace).ImportedEntitiesHolder = holder;
                    break;

                case "GeometricModel__PlanSpace":
                    (instance as PlanSpace).GeometricModelHolder = holder;
                    break;
            }
        }
        #endregion

        #endregion
    }
}
