namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>The clothoid formulations a spiral may follow (this library's spirals and the complex constructions' spiral shifts name them).</summary>
    public enum ClothoidType
    {
        Normal = 0,
        Default = 0,
        Bearing,
        BienenfeldType2,
        Directorix,
    }
}
