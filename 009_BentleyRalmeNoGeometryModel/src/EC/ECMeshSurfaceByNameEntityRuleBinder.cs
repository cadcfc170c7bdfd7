/*
 * Builds the lightweight class for MeshSurfaceByNameEntityRule on first read and caches it. Its
 * base is the base geometric rule class and its factory is MeshSurfaceByNameEntityRule.Create. The
 * getter adds no properties to it.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Formatting.Dgn;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    class ECMeshSurfaceByNameEntityRuleBinder
    {
        private const string CLASS_MeshSurfaceByNameEntityRule = "MeshSurfaceByNameEntityRule";
        private const string PROP_MeshSurfaceByNameEntityRule_Reverse = "Reverse";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The base is ECBaseGeometricRuleBinder.Class rather than
                    // ECClassBinder<ECEnhancedRuleBinder>.Class.
                    m_class = ModelLightweightClass.Create<MeshSurfaceByNameEntityRule>(CLASS_MeshSurfaceByNameEntityRule, ECBaseGeometricRuleBinder.Class, MeshSurfaceByNameEntityRule.Create);
                }
                return m_class;
            }
        }
        private enum PropertyIndex
        {
            Reverse = 1
        }
    }
}
