namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    /// <summary>A regression element that reports how many perturbations (varied parameters) it has.</summary>
    public interface IPerturbQuery
    {
        ulong Count { get; }
    }
}
