/*
 * Registers "FeaturizedEntityNameSet" as a lightweight EC class under the GeometricEntityNameSet
 * class and links its instances to a geometric container. The Class getter builds the class once,
 * caches it and attaches holder delegates. Those delegates read or write the
 * GeometricComponentHolder only for the "GeometricContainer__FeaturizedEntityNameSet" relationship
 * in the Forward direction.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;


using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.EC;
using Bentley.RalmeNo.Geometry.ScalableMesh.Rule;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECFeaturizedEntityNameSetBinder 
        {
        #region Class name: FeaturizedEntityNameSet
        private const string CLASS_FeaturizedEntityNameSet = "FeaturizedEntityNameSet";
        #endregion

        #region Accessors: FeaturizedEntityNameSet
        /// <summary>
        /// The field is typed ModelLightweightClass, but Class exposes it as LightweightClass.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static LightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Parent built through ECGeometricEntityNameSetBinder.Class; the lambda
                    // supplies new FeaturizedEntityNameSet instances.
                    m_class = ModelLightweightClass.Create<FeaturizedEntityNameSet>(CLASS_FeaturizedEntityNameSet,
                                                    ECGeometricEntityNameSetBinder.Class, ()=>FeaturizedEntityNameSet.Create ());
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }
        /// <summary>
        /// Returns null unless the relationship name and Forward direction both match, in which
        /// case it returns the name set's GeometricComponentHolder.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder nameSetHolder = null;

            if (relation.RelationshipClass.Name             == @"GeometricContainer__FeaturizedEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                // Cast to the base name-set type that declares GeometricComponentHolder; throws
                // for an instance of another type.
                var nameSet = (GeometricEntityNameSet) instance;
                nameSetHolder = nameSet.GeometricComponentHolder;
                }

            return nameSetHolder;
            }

        /// <summary>
        /// Assigns the holder only when the same name and direction test passes; every other
        /// relationship is ignored.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name             == @"GeometricContainer__FeaturizedEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                var nameSet = (GeometricEntityNameSet) instance;
                nameSet.GeometricComponentHolder = holder;
                }
            }
        #endregion
        }
    }
