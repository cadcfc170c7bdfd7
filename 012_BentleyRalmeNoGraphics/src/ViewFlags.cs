namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// View flags of a viewport.
    /// </summary>
    public struct ViewPortFlags
        {
        /// <summary>
        /// Whether line weights are shown.
        /// </summary>
        public bool LineWeights;

        /// <summary>
        /// Whether transparency is shown.
        /// </summary>
        public bool Transparency;

        /// <summary>
        /// Whether fill is shown.
        /// </summary>
        public bool Fill;

        /// <summary>
        /// Whether the camera is on.
        /// </summary>
        public bool Camera;

        /// <summary>
        /// The render mode.
        /// </summary>
        public RenderModeType RenderMode;

        /// <summary>
        /// Whether front clipping is off.
        /// </summary>
        public bool NoFrontClip;

        /// <summary>
        /// Whether back clipping is off.
        /// </summary>
        public bool NoBackClip;
        }

    /// <summary>
    /// The nominal rotation of a view.
    /// </summary>
    public enum ViewRotationType
        {
        /// <summary>
        /// Values past Bottom are view kinds specific to this tool rather than standard rotations;
        /// keep the numbers fixed.
        /// </summary>
        None = 0,
        Top = 1,
        Left = 2,
        Right = 3,
        Front = 4,
        Back = 5,
        Bottom = 6,
        LongSection = 7,
        DynamicCrossSection = 8,
        SuperElevation = 9,
        LinearAssociatedSpace = 10,
        /// <summary>
        /// The isometric rotations the presentation library's manipulators are shown in (Isometric is the host's default one).
        /// </summary>
        IsoLeft = 11,
        IsoRight = 12,
        IsoTopLeft = 13,
        IsoTopRight = 14,
        Isometric = IsoLeft,
        TopView = Top
        }
    }
