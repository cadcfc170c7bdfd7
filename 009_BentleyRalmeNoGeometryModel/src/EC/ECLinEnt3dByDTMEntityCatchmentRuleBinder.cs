/*
 * Lazily builds the lightweight EC class named LinEnt3dByDTMEntityCatchmentRule. It derives from
 * ECBaseLinEnt3dRuleBinder.Class and uses LinEnt3dByDTMEntityCatchmentRule.Create as its factory.
 * It adds no properties of its own.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using ECObjectsv3 = Bentley.ECObjects;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;

using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using System.Windows.Forms;
using Bentley.RalmeNo.Objects.Data;




namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECLinEnt3dByDTMEntityCatchmentRuleBinder
    {
        // --- The lightweight class
        private const string                CLASS_LinEnt3dByDTMEntityCatchmentRule = "LinEnt3dByDTMEntityCatchmentRule";
        private static ModelLightweightClass m_class;
        public  static ModelLightweightClass Class
            {
            get
                {
                // The class is created only on the first read, while the static field is still
                // null; every later read returns the same cached instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<LinEnt3dByDTMEntityCatchmentRule> (CLASS_LinEnt3dByDTMEntityCatchmentRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByDTMEntityCatchmentRule.Create);
                    }

                return m_class;
                }
        }
    }
    }
