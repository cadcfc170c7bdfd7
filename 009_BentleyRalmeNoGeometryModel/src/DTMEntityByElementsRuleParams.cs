/*
 * Holds the four construction settings for a DTM built from elements, each wrapped in an entry
 * object: point tolerance, line tolerance, edge-trimming option and maximum side length. Field
 * initializers give every instance its defaults. The double-valued constructor overwrites those
 * defaults in place, while the entry-valued constructor replaces them with the caller's objects.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Structs;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.TerrainModel;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule input parameters
    /// </summary>
    public class DTMEntityByElementsRuleParams
    {
        #region private data
        /// <summary>
        /// Default point tolerance value
        /// </summary>
        public const double DefaultPointTolerance = 0.0001;

        /// <summary>
        /// The field initializers run before every constructor body, so each instance starts with
        /// its own entry objects holding these defaults.
        /// </summary>
        DistanceEntry m_pointTolerance = new DistanceEntry(DefaultPointTolerance);

        /// <summary>
        /// Default line tolerance value
        /// </summary>
        public const double DefaultLineTolerance = 0.0001;

        DistanceEntry m_lineTolerance = new DistanceEntry(DefaultLineTolerance);

        /// <summary>
        /// The edge option defaults to DTMEdgeOptionByTriangleMax, and the maximum side defaults to
        /// 100.0.
        /// </summary>
        OptionEntry<DTMEdgeOption> m_edgeOption = new OptionEntry<DTMEdgeOption>(DTMEdgeOption.DTMEdgeOptionByTriangleMax);

        DistanceEntry m_maxSide = new DistanceEntry(100.0);

        #endregion

        #region publics

        /// <summary>
        /// Private, so the only parameterless route is DefaultParameters, which keeps every
        /// field-initializer default.
        /// </summary>
        private DTMEntityByElementsRuleParams() { }

        /// <summary>
        /// Constructor by parameters.
        /// </summary>
        public DTMEntityByElementsRuleParams(DistanceEntry pointTolerance, DistanceEntry lineTolerance, OptionEntry<DTMEdgeOption> edgeOption, DistanceEntry maxSideLength)
        {
            // Stores the caller's entry objects themselves rather than copies, so later changes to
            // those entries show here, and a null argument makes that property null.
            m_pointTolerance = pointTolerance;
            m_lineTolerance = lineTolerance;
            m_edgeOption = edgeOption;
            m_maxSide = maxSideLength;
        }

        /// <summary>
        /// Constructor by parameters.
        /// </summary>
        public DTMEntityByElementsRuleParams(double pointTolerance, double lineTolerance, DTMEdgeOption edgeOption, double maxSideLength)
        {
            // Writes into the entries made by the field initializers instead of replacing them, so
            // these entries belong to this instance alone.
            m_pointTolerance.Value = pointTolerance;
            m_lineTolerance.Value = lineTolerance;
            m_edgeOption.Value = edgeOption;
            m_maxSide.Value = maxSideLength;
        }

        /// <summary>
        /// Retrieve a parameter set with default values
        /// </summary>
        public static DTMEntityByElementsRuleParams DefaultParameters
        {
            get
            {
                // Builds a new instance on every read, so changing the returned entries never
                // alters what another caller gets.
                return new DTMEntityByElementsRuleParams();
            }
        }

        /// <summary>
        /// Gets the PointTolerance
        /// </summary>
        public DistanceEntry PointTolerance { get { return m_pointTolerance; } }

        /// <summary>
        /// Gets the LineTolance
        /// </summary>
        public DistanceEntry LineTolance { get { return m_lineTolerance; } }

        /// <summary>
        /// Gets the EdgeTrimmingOption
        /// </summary>
        public OptionEntry<DTMEdgeOption> EdgeTrimmingOption { get { return m_edgeOption; } }

        /// <summary>
        /// Gets the MaxSide
        /// </summary>
        public DistanceEntry MaxSide { get { return m_maxSide; } }

        #endregion
    }
}
