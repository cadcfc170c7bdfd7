/*
 * Registers "PointEntityNameSet" directly under the named-entity-set-referencing class, built once
 * and cached. It records "PointEntity2dNameSet" as an earlier name. No holder delegates are
 * attached.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;


using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.EC;
using Bentley.RalmeNo.Geometry.ScalableMesh.Rule;
using Bentley.GeometryNET;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECPointEntityNameSetBinder 
        {
        #region Class name: PointEntityNameSet
        private const string CLASS_PointEntityNameSet = "PointEntityNameSet";
        #endregion

        #region Accessors: PointEntityNameSet
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Unlike the linear, solid and surface name sets, this class does not inherit
                    // from the GeometricEntityNameSet class.
                    m_class = ModelLightweightClass.Create<PointEntityNameSet>(CLASS_PointEntityNameSet,
                                                    ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, ()=>PointEntityNameSet.Create ());
                    // Maps the earlier name "PointEntity2dNameSet" in the named schema to this
                    // class through ECHelpers.
                    ECHelpers.SetPreviousClassName (m_class, "PointEntity2dNameSet", @"Bentley_Civil__Model_Geometry.02.01");
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
