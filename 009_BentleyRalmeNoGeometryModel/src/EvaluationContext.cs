using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Context of rule evaluation.
    /// </summary>
    public abstract class EvaluationContext
    {
        /// <summary>
        /// Profile element which may be used to build geometric entities.
        /// </summary>
        public abstract ProfileElement ProfileElement { get; }
    }
}
