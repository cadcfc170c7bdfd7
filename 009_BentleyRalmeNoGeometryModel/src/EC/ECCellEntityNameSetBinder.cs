/*
 * Registers the lightweight EC class "CellEntityNameSet" and links its instances to a geometric
 * container through one named relationship. The Class getter builds the class on first use, with
 * the GeometricEntityNameSet class as its parent. It then hands the two holder delegates to the
 * class. Those delegates read and write the name set's GeometricComponentHolder for that
 * relationship only.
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
    public class ECCellEntityNameSetBinder 
        {
        #region Class name: CellEntityNameSet
        private const string CLASS_CellEntityNameSet = "CellEntityNameSet";
        #endregion

        #region Accessors: CellEntityNameSet
        /// <summary>
        /// Built on the first read of Class and returned unchanged on every later read.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The parent class comes from ECGeometricEntityNameSetBinder.Class, so that
                    // class is built first if needed, and the lambda is the factory for new
                    // CellEntityNameSet instances.
                    m_class = ModelLightweightClass.Create<CellEntityNameSet>(CLASS_CellEntityNameSet,
                                                    ECGeometricEntityNameSetBinder.Class, ()=>CellEntityNameSet.Create ());
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }
        /// <summary>
        /// Returns the name set's holder only for "GeometricContainer__CellEntityNameSet" read in
        /// the Forward direction, and null for any other relationship or direction.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder nameSetHolder = null;

            if (relation.RelationshipClass.Name             == @"GeometricContainer__CellEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                // The cast is to the base name-set type because the holder property is declared
                // there, and it throws if the instance is not a GeometricEntityNameSet.
                var nameSet = (GeometricEntityNameSet) instance;
                nameSetHolder = nameSet.GeometricComponentHolder;
                }

            return nameSetHolder;
            }

        /// <summary>
        /// Stores the holder under the same name and direction test as GetObjectHolder; any other
        /// relationship is ignored without error.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name             == @"GeometricContainer__CellEntityNameSet" &&
                relation.RelatedDirection                   == RelatedInstanceDirection.Forward)
                {
                var nameSet = (GeometricEntityNameSet) instance;
                nameSet.GeometricComponentHolder = holder;
                }
            }
        #endregion
        }
    }
