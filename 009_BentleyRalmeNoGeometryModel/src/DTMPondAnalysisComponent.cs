/*
 * Defines the single child object of the pond analysis rule; it holds no data of its own and only
 * chooses which CivilObject base constructor runs.
 */
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.GMInternal;
using Bentley.RalmeNo.Objects.DataInt;
using Bentley.RalmeNo.Objects.DataNonInt;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// DTMPondAnalysisComponent is the sole layer 1 entity of DTMPondAnalysisRule
    ///
    /// Rule Entity Instance Hierarchy
    ///
    /// |_ DTMPondAnalysisRule
    ///    |_ DTMPondAnalysisComponent    this
    /// </summary>
    public class DTMPondAnalysisComponent : CivilObject
    {
        /// <summary>
        /// Passes false for the sync-id flag; the static Create factory uses this private
        /// constructor.
        /// </summary>
        private DTMPondAnalysisComponent()
            : base(false) { }

        protected DTMPondAnalysisComponent(bool assignNewSyncId)
            : base(assignNewSyncId) { }

        internal static DTMPondAnalysisComponent Create()
        { return new DTMPondAnalysisComponent(); }

        /// <summary>
        /// Builds the object within the given GeometricSpace.
        /// </summary>
        public DTMPondAnalysisComponent(GeometricSpace geomSpace)
            : base(geomSpace) { }
    }
}
