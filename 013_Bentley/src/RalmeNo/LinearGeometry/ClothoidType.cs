namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>The clothoid formulations a spiral may follow (013's spirals and 014's spiral shifts name them).</summary>
    public enum ClothoidType
    {
        Normal = 0,
        Default = 0,
        Bearing,
        BienenfeldType2,
        Directorix,
    }
}
