/*
 * Registers "SolidEntityNameSet" under the GeometricEntityNameSet class and links its instances to
 * a geometric container. Class builds it once, caches it and attaches holder delegates. Those
 * delegates read or write GeometricComponentHolder only for
 * "GeometricContainer__SolidEntityNameSet" in the Forward direction.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;


using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.EC;
using Bentley.RalmeNo.Geometry.ScalableMesh.Rule;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECSolidEntityNameSetBinder 
        {
        #region Class name: SolidEntityNameSet
        private const string CLASS_SolidEntityNameSet = "SolidEntityNameSet";
        #endregion

        #region Accessors: SolidEntityNameSet
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Parent built through ECGeometricEntityNameSetBinder.Class; the lambda
                    // creates new SolidEntityNameSet instances.
                    m_class = ModelLightweightClass.Create<SolidEntityNameSet>(CLASS_SolidEntityNameSet,
                                                    ECGeometricEntityNameSetBinder.Class, ()=>SolidEntityNameSet.Create ());
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }
        /// <summary>
        /// Gives null for any relationship name or direction other than the matching forward one,
        /// and otherwise returns the name set's holder.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder nameSetHolder = null;

            if (relation.RelationshipClass.Name             == @"GeometricContainer__SolidEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                // Casts to the base type that declares GeometricComponentHolder; an instance of
                // another type throws.
                var nameSet = (GeometricEntityNameSet) instance;
                nameSetHolder = nameSet.GeometricComponentHolder;
                }

            return nameSetHolder;
            }

        /// <summary>
        /// Assigns the holder only when the name and direction match; any other relationship leaves
        /// the instance unchanged.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name             == @"GeometricContainer__SolidEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                var nameSet = (GeometricEntityNameSet) instance;
                nameSet.GeometricComponentHolder = holder;
                }
            }
        #endregion
        }
    }
