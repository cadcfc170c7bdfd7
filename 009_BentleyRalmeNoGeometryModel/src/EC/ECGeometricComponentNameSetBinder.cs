/*
 * Registers the "GeometricComponentNameSet" EC class under the named-entity-set-referencing class,
 * built once on first read and cached. It also records an earlier class name with its schema. No
 * object holder delegates are attached.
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
    public class ECGeometricComponentNameSetBinder 
        {
        #region Class name: GeometricComponentNameSet
        private const string CLASS_GeometricComponentNameSet = "GeometricComponentNameSet";
        #endregion

        #region Accessors: GeometricComponentNameSet
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The parent comes from the generic
                    // ECClassBinder<ECNamedEntitySetReferencingBinder>.Class rather than from the
                    // GeometricEntityNameSet class.
                    m_class = ModelLightweightClass.Create<GeometricComponentNameSet>(CLASS_GeometricComponentNameSet,
                                                    ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, ()=>GeometricComponentNameSet.Create ());
                    // Ties the older class name "RoundaboutNameSetCollection" in the named schema
                    // to this class through ECHelpers.
                    ECHelpers.SetPreviousClassName (m_class, "RoundaboutNameSetCollection", @"Bentley_Civil__Model_IR.02.01");
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
