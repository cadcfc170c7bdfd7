/*
 * Creates and caches the lightweight EC class for SurfaceGeometryAspect. The class derives from
 * the class of ECGeometricGeometryAspectBinder, and its instances come from
 * SurfaceGeometryAspect.Create. Its holder delegates resolve no relationship: the getter returns
 * null for every input and the setter leaves the instance as it was.
 */
using System;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// Provides EC binding for <see cref="SurfaceGeometryAspect"/>.
    /// </summary>
    public class ECSurfaceGeometryAspectBinder
    {
        /// <summary>
        /// Null until the first read of Class. That read builds the class once, and later reads
        /// hand back the same object.
        /// </summary>
        private static ModelLightweightClass m_class;
        
        private const string CLASS_SurfaceGeometryAspect = "SurfaceGeometryAspect";
      
        /// <summary>
        /// Returns a lightweight (EC-based) class description for this binder.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (ECSurfaceGeometryAspectBinder.m_class == null)
                    {
                    ECSurfaceGeometryAspectBinder.m_class = ModelLightweightClass.Create
                        (
                        ECSurfaceGeometryAspectBinder.CLASS_SurfaceGeometryAspect,
                        ECClassBinder<ECGeometricGeometryAspectBinder>.Class,
                        SurfaceGeometryAspect.Create
                        );
                
                    // These delegates do not chain to the GeometricGeometryAspect delegates; they
                    // only read the relationship name.
                    ECSurfaceGeometryAspectBinder.m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));
                    }

                return ECSurfaceGeometryAspectBinder.m_class;
            }
        }

        /// <summary>
        /// Returns null for every instance and relationship.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            String relName = relation.RelationshipClass.Name;
            return null;
        }               

        /// <summary>
        /// Leaves the instance unchanged for every relationship and holder.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            String relName = relation.RelationshipClass.Name;
        }

    }

}
