using Bentley.RalmeNo;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Objects.ECDataBinder;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.ModelSpaceData;
using Bentley.RalmeNo.Geometry.Kernel;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Geometry.ParametricCell.Handles;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    /// <summary>
    /// This class is used by RalmeNo code to create a lightweight class to provide runtime metadata for
    /// ECSecondaryAlignmentRuleBinder, which is used to construct and read instances of the ECSchema class as they
    /// are stored in DgnElements.
    /// </summary>
    public class ECSecondaryAlignmentRuleBinder
    {
        /// <summary>
        /// Built once on first access to Class and shared by every secondary alignment rule.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        private const string CLASS_SecondaryAlignmentRule = "SecondaryAlignmentRule";

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    #region Lightweight Class Construction

                    // Adds no properties or relationship delegates of its own; everything comes
                    // from the base corridor element rule class.
                    m_class = ModelLightweightClass.Create(
                        CLASS_SecondaryAlignmentRule,
                        ECBaseCorridorElementRuleBinder.Class,
                        true,
                        delegate { return SecondaryAligmentRule.Create(); }
                        );
                    #endregion
                }

                return m_class;
            }
        }
    }
}
