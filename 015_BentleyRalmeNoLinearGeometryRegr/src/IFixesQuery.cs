namespace Bentley.RalmeNo.LinearGeometry.Regression
{
    /// <summary>A regression element that reports how many fixes (held parameters) it has.</summary>
    public interface IFixesQuery
    {
        ulong Count { get; }
    }
}
