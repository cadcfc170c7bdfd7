/*
 * Lazily builds the lightweight EC class named LinEnt3dByLinearPointCollectionEntityRule. It
 * derives from ECBaseLinEnt3dRuleBinder.Class and uses
 * LinEnt3dByLinearPointCollectionEntityRule.Create as its factory. It adds no properties of its
 * own.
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
    public class ECLinEnt3dByLinearPointCollectionEntityRuleBinder
    {
        // --- The lightweight class
        private const string                CLASS_LinEnt3dByLinearPointCollectionEntityRule = "LinEnt3dByLinearPointCollectionEntityRule";
        private static ModelLightweightClass m_class;
        public  static ModelLightweightClass Class
            {
            get
                {
                // The class is created only on the first read, while the static field is still
                // null; every later read returns that same cached instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<LinEnt3dByLinearPointCollectionEntityRule> (CLASS_LinEnt3dByLinearPointCollectionEntityRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByLinearPointCollectionEntityRule.Create);
                    }

                return m_class;
                }
        }
    }
    }
