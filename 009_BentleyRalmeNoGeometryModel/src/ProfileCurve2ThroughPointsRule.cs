using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base rule to create a ProfileCurve through two chainages
    /// </summary>
    public abstract class ProfileCurve2ThroughPointsRule : ProfileCurveBaseRule
    {
        #region EntryTag

        /// <summary>
        /// Reference table of the port entries of a ProfileCurve2ThroughPointsRule instance.
        /// </summary>
        public enum EntryTag
        {
            /// <summary>
            /// An entry of type <see cref="PointEntry"/> indicates the start chainage for the created profile curve.
            /// </summary>
            StartPoint = 1,
            /// <summary>
            /// An entry of type <see cref="PointEntry"/> indicates the end chainage for the created profile curve.
            /// </summary>
            EndPoint = 2,
        }

        #endregion //EntryTag

        #region SolutionSelection

        /// <summary>
        /// Reference table of the possible solution direction values for the profile curve.
        /// </summary>
        public enum SolutionSelection
        {
            /// <summary>
            /// Indicates the solution direction should be crest.
            /// </summary>
            Crest = 1,
            /// <summary>
            /// Indicates the solution direction should be sag.
            /// </summary>
            Sag = 2,
        }

        #endregion //SolutionSelection

        #region Done
        #region Not for the public - used via file format

        /// <summary>
        /// Parameterless constructor for the file-format reader of derived rules; no station
        /// entries exist until loading.
        /// </summary>
        protected internal ProfileCurve2ThroughPointsRule()
        {
        }

        #endregion //Not for the public - used via file format

        #region Constructors

        /// <summary>
        /// Constructs a <see cref="ProfileCurve2ThroughPointsRule"/> with a fully specified topology.
        /// </summary>
        /// <param name="civilModel">Containing Civil DataModel</param>
        /// <param name="startPoint"><see cref="PointEntry"/> for the start profile station</param>
        /// <param name="endPoint"><see cref="PointEntry"/> for the end profile station</param>
        /// <param name="curveGeometry">A reference to a <see cref="ProfileCurveGeometry"/> value that is obtained upon successful creation of the line with this <see cref="ProfileCurveBaseRule"/>.</param>
        public ProfileCurve2ThroughPointsRule(CivilModel civilModel, PointEntry startPoint, PointEntry endPoint, OptionEntry<ProfileCurveGeometry> curveGeometry)
            : base(civilModel, curveGeometry)
        {
            // Initialize the entry list
            AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            // Entry tags 1 and 2 are reserved here; derived rules start at 11 to avoid clashing
            // with them.
            AddEntry((uint)EntryTag.EndPoint, endPoint.ShallowCopy());
        }

        #endregion //End Constructors

        #region Public Properties

        public PointEntry StartPoint
        {
            get 
            {
                return (PointEntry)GetEntry((uint)EntryTag.StartPoint); 
            }
        }

        public PointEntry EndPoint
        {
            get 
            {
                return (PointEntry)GetEntry((uint)EntryTag.EndPoint); 
            }
        }

        #endregion //End Public Properties

        #region Internal methods

        /// <summary>
        /// Reverses the rule by mirroring both station X values about the element length, in place
        /// on the shared point elements. Example: length 500 and X 40 give 460. Both points must
        /// exist, or this dereferences null.
        /// </summary>
        public override void ReverseRule(object element)
        {
            double length = GetPlanElementLength(element as ProfileEntity);
            PointEntry sp = StartPoint;
            sp.PointElement.Coordinates = new DPoint3d(length - sp.PointElement.Coordinates.X, sp.PointElement.Coordinates.Y);
            PointEntry ep = EndPoint;
            ep.PointElement.Coordinates = new DPoint3d(length - ep.PointElement.Coordinates.X, ep.PointElement.Coordinates.Y);

            base.ReverseRule(element);
        }

        #endregion

        #region CifElement overrides

        /// <summary>
        /// Logs each missing station separately, so both can be reported in one pass.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (StartPoint == null)
            {
                report.AddLog(true, this, " : Missing StartPoint.");
            }
            if (EndPoint == null)
            {
                report.AddLog(true, this, " : Missing EndPoint.");
            }
        }

        #endregion //End CifElement overrides

        #endregion
        #region Logger
        internal class Logger
        {
            public static ILogger Log { get { return s_logger; } }
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurve2ThroughPointsRule");
        }
        #endregion
    }
}
