/*
 * Bundles the inputs of one superelevation computation: the calculator given at construction, a
 * list of lane sets, and a list of curve infos. The lane-set list is created once in the
 * constructor, and the same list is handed out on every read of LaneSets, so callers fill it by
 * adding to the returned list.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.GraphicalFilters;
using Bentley.RalmeNo.Objects.RoadSection;
using Bentley.RalmeNo.Objects.CadSystem;
using Bentley.RalmeNo.GeometryModel.Uniformat;
using Bentley.RalmeNo.DomainModel;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Objects.GeometricModel;
using Bentley.RalmeNo.DomainModel.Superelevation;
using Bentley.RalmeNo.Model.Serialization.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class ComputeSuperInput
    {
        public ComputeSuperInput(SuperelevationCalculator xmlSuperelevation)
        {
            m_xmlSuperelevation = xmlSuperelevation;

            m_laneSets = new List<SuperRangeLaneSet>();
        }

        public SuperelevationCalculator InputXmlSuperelevation { get { return m_xmlSuperelevation; } }
        public List<SuperRangeLaneSet> LaneSets { get { return m_laneSets; } }
        /// <summary>
        /// CurveSets stays null until a caller assigns it, because the constructor never creates a
        /// curve list.
        /// </summary>
        public List<SuperElevationHelpers.CurveInfo> CurveSets { get { return m_curveSets; } set { m_curveSets = value; } }

        private SuperelevationCalculator m_xmlSuperelevation;
        private List<SuperRangeLaneSet> m_laneSets;
        private List<SuperElevationHelpers.CurveInfo> m_curveSets;
    }
}
