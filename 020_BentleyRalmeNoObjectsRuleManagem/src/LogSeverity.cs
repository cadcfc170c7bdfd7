namespace Bentley.RalmeNo.Objects.RuleManagement
{
#pragma warning disable 1591
  public enum LogSeverity
  {
    /// <summary>
    /// Ordered from least to most severe.
    /// </summary>
    Information,
    GeometryConstruction,
    Error,
    Critical
  }
#pragma warning restore 1591
}
