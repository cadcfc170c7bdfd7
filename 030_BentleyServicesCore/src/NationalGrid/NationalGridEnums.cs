namespace Bentley.Services.Core.NationalGrid
{
    /// <summary>
    /// Enumeration of the Ellipsoid types that can be used to calculate the coordinates of a reference
    /// </summary>
    public enum EllipsoidType
    {
        /// <summary>
        /// The reference ellipsoid used when converting a grid reference to coordinates.
        /// </summary>
        Osgb36, Grs80
    }

    /// <summary>
    /// Enumeration of the Tile size categories in NTF
    /// </summary>
    public enum NationalGridTileSize
    {
        /// <summary>
        /// Ordered from the largest square to the smallest.
        /// </summary>
        OneHundredKilometerSquare,
        FiftyKilometerSquare,
        TwentyKilometerSquare,
        TenKilometerSquare,
        FiveKilometerSquare,
        OneKilometerSquare,
        HalfKilometerSquare
    }

    /// <summary>
    /// Set from the "02" header. Each value selects a different record layout while the tile is
    /// read, and a tile that matches no header name keeps the default LandformProfileContour.
    /// </summary>
    public enum NtfTileType
    {
        LandformProfileContour,
        LandrangerPanoramaContour,
        LandformProfileDtm,
        LandrangerPanoramaDtm
    }
}
