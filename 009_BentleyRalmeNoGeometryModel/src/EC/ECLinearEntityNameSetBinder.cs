/*
 * Registers "LinearEntityNameSet" under the GeometricEntityNameSet class, records an earlier class
 * name, and links instances to a geometric container. Class builds all of this once and caches it.
 * The holder delegates read or write GeometricComponentHolder only for the
 * "GeometricContainer__LinearEntityNameSet" relationship in the Forward direction.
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
    public class ECLinearEntityNameSetBinder 
        {
        #region Class name: LinearEntityNameSet
        private const string CLASS_LinearEntityNameSet = "LinearEntityNameSet";
        #endregion

        #region Accessors: LinearEntityNameSet
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Parent built through ECGeometricEntityNameSetBinder.Class; the lambda
                    // creates new LinearEntityNameSet instances.
                    m_class = ModelLightweightClass.Create<LinearEntityNameSet>(CLASS_LinearEntityNameSet,
                                                    ECGeometricEntityNameSetBinder.Class, ()=>LinearEntityNameSet.Create ());

                    // Records "LinearEntity2dInPlanNameSet" in the named schema as an earlier name
                    // of this class through ECHelpers.
                    ECHelpers.SetPreviousClassName (m_class, "LinearEntity2dInPlanNameSet", @"Bentley_Civil__Model_Geometry.02.01");
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }
        /// <summary>
        /// Returns null unless both the relationship name and the Forward direction match, and
        /// otherwise returns the holder stored on the name set.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder nameSetHolder = null;

            if (relation.RelationshipClass.Name             == @"GeometricContainer__LinearEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                // Casts to the base type that declares GeometricComponentHolder; an instance of
                // another type makes the cast throw.
                var nameSet = (GeometricEntityNameSet) instance;
                nameSetHolder = nameSet.GeometricComponentHolder;
                }

            return nameSetHolder;
            }

        /// <summary>
        /// Writes the holder under the same name and direction test; any other relationship is
        /// ignored.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name             == @"GeometricContainer__LinearEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                var nameSet = (GeometricEntityNameSet) instance;
                nameSet.GeometricComponentHolder = holder;
                }
            }
        #endregion
        }
    }
