/*
 * Registers the "GeometricEntityNameSet" EC class, built once on first read and cached. The cell,
 * featurized, linear, solid and surface name-set binders use it as their parent.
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
    public class ECGeometricEntityNameSetBinder 
        {
        #region Class name: GeometricEntityNameSet
        private const string CLASS_GeometricEntityNameSet = "GeometricEntityNameSet";
        #endregion

        #region Accessors: GeometricEntityNameSet
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The parent is the named-entity-set-referencing class, and no holder
                    // delegates are set here; the subclasses attach their own.
                    m_class = ModelLightweightClass.Create<GeometricEntityNameSet>(CLASS_GeometricEntityNameSet,
                                                    ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, ()=>GeometricEntityNameSet.Create ());
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
