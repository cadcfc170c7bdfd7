using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// An interface to access color information for viewport graphic
    /// </summary>
    public interface IElemDisplayParams
        {
        /// <summary>
        /// True if element color is RGB
        /// </summary>
        bool UseElemColorRGB { get; }

        ///<summary>
        ///The colour of the element, if it is an RGB color
        ///</summary>
        uint ElemColorRGB { get; set; }

        /// <summary>
        /// Element symbology override (non-resolved)
        /// </summary>
        ISymbology Symbology { get; }

        /// <summary>
        /// Element transparency override
        /// </summary>
        double Transparency { get; set; }

        /// <summary>
        /// Element display priority
        /// </summary>
        int Priority { get; set; }
        }

    /// <summary>
    /// An interface for drawing transient graphics in a view
    /// </summary>
    public interface IViewTransients
        {
        /// <summary>
        /// Alert the caller to draw transient domain specific graphics on top or in place of a view.
        /// </summary>
        /// <param name="viewContext">The current decorator view context.</param>
        /// <param name="isPreUpdate">True before the view is normally drawn or false after.</param>
        void DrawTransients(IViewContext viewContext, bool isPreUpdate);
        }
    }
