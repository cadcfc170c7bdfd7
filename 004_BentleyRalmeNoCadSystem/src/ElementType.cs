namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Element type ids. From dgnelement.h ElementType.
    /// </summary>
    public enum ElementType
        {
        /// <summary>
        /// None is 0, and there is no entry for 1. The values are fixed numbers with gaps, such as
        /// 13, 20 and 29 to 32, so they must not be renumbered. Casting an int can yield a value
        /// that has no name here.
        /// </summary>
        None,
        CellHeader = 2,
        Line = 3,
        LineString = 4,
        GroupData = 5,
        Shape = 6,
        /// <summary>
        /// TextNode was planned for compatibility with TSCRIPT, but was never added.
        /// </summary>
        TextNode = 7,
        DigSetData = 8,
        DgnFileHeader = 9,
        LevSym = 10,
        Curve = 11,
        ComplexString = 12,
        ComplexShape = 14,
        Ellipse = 15,
        Arc = 16,
        Text = 17,
        Surfce = 18,
        Solid = 19,
        BsplinePole = 21,
        PointString = 22,
        Cone = 23,
        BsplineSurface = 24,
        BsurfBoundary = 25,
        BsplineKnot = 26,
        BsplineCurve = 27,
        BsplineWeight = 28,
        Dimension = 33,
        SharedCellDefinition = 34,
        SharedCellInstance = 35,
        Multiline = 36,
        Tag = 37,
        DgnStoreComponent = 38,
        DgnStoreHeader = 39,
        Type44 = 44,
        MicroStation = 66,
        /// <summary>
        /// Bitmap header
        /// </summary>
        RasterHeader = 87,
        /// <summary>
        /// Bitmap data
        /// </summary>
        RasterComponent = 88,
        /// <summary>
        /// Bitmap reference
        /// </summary>
        RasterReference = 90,
        /// <summary>
        ///  Reference definition
        /// </summary>
        RasterReferenceComponent = 91,
        /// <summary>
        /// Bitmap hierarchy header
        /// </summary>
        RasterHierarchy = 92,
        /// <summary>
        /// Bitmap hierarchy definition
        /// </summary>
        RasterHierarchyComponent = 93,
        RasterFrame = 94,
        TableEntry = 95,
        Table = 96,
        ViewGroup = 97,
        View = 98,
        LevelMask = 99,
        ReferenceAttachment = 100,
        MeshHeader = 105,
        // The element kinds a graphical filter keeps (the graphical filter model's Filter.GetSupportedElementTypes), past the DGN types above.
        Cell = 200,
        DgnTagElement,
        Model,
        ClosedPath,
        ClosedSolid,
        ClosedSurface,
        ClosedFaceted,
        OpenedPath,
        Point,
        DgnTextElement,
        Surface,
        Template,
        Faceted,
        Shape2D,
        // The terrain graphical filters' kinds.
        HotspotPoint,
        AnnotationEntry
        }
    }
