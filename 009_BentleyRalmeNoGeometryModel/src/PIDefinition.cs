using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.DataStructures;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Persistence.Operations;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Profile by PI rule's PI definition
    /// </summary>
    sealed class PIDefinition
    {
        /// <summary>
        /// The private constructor and Create allow an empty instance to be made, with fields
        /// filled in afterwards.
        /// </summary>
        private PIDefinition() { }
        internal static PIDefinition Create() => new PIDefinition();

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="tag">tag</param>
        /// <param name="coordinates">coordinates</param>
        /// <param name="vcParameter">vertical curve parameter</param>
        public PIDefinition(uint tag, DPoint3d coordinates, double vcParameter)
        {
            // The tag identifies this vertex; ConstructionErrorType and the two ruled flags keep
            // their defaults, so a new definition reports the default status and has no ruled
            // values.
            Tag = tag;
            Coordinates = coordinates;
            VerticalCurveParameter = vcParameter;
        }

        /// <summary>
        /// coordinates of the PI
        /// </summary>
        public DPoint3d Coordinates { get; internal set; }

        /// <summary>
        /// tag of the PI
        /// </summary>
        public uint Tag { get; internal set; }

        /// <summary>
        /// construction error type
        /// </summary>
        public ProfileByPIVetextEvaluationStatus ConstructionErrorType { get; internal set; }

        /// <summary>
        /// vertical curve parameter
        /// </summary>
        public double VerticalCurveParameter { get; internal set; }

        /// <summary>
        ///  Indicates that PIDefinition.Tag is RuledPoint when the value is true
        /// </summary>
        public bool RuledPoint { get; internal set; }

        /// <summary>
        /// Indicates that PIDefinition.VCParameter is RuledVCParameter when the value is true. 
        /// </summary>
        public bool RuledVCParameter { get; internal set; }
    }
}
