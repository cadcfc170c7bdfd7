namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    /// <summary>A regression element whose fit the algorithm varies: it has perturbations (parameters to vary).</summary>
    public abstract class MECElementEnhanced : MECElement
    {
        /// <summary>Number of the element's perturbations.</summary>
        public abstract ulong PerturbsCount { get; }
    }
}
