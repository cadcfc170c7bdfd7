#pragma warning disable CA1028, CA1720, SA1629 // Documentation should use same words as native SDK
#nullable disable

using System;
using System.Drawing;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// An interface to the viewport in order to support viewport flags and also test for visibility of points
    /// </summary>
    public interface IViewport
        {
        /// <summary>
        /// Gets the <see cref="Bentley.RalmeNo.Graphics.IViewDraw"/> associated with this viewport
        /// </summary>
        IViewDraw ViewDraw { get; }

        /// <summary>
        /// Gets the index that is associated with this viewport.
        /// </summary>
        int ViewIndex { get; }

        /// <summary>
        /// Sets the default symbology on the viewport
        /// </summary>
        void SetDefaultSymbology();

        /// <summary>
        /// Sets the symbology for manipulator drawing
        /// </summary>
        /// <param name="drawPurpose">The draw state.</param>
        /// <param name="lineWidthPixels">The line width in pixels.</param>
        /// <param name="lineCodeValue">The line pattern.</param>
        void SetManipulatorSymbology(ManipulatorDrawState drawPurpose, int lineWidthPixels, uint lineCodeValue);

        /// <summary>
        /// Sets construction element symbology on the Viewport
        /// </summary>
        void SetDefaultConstructionSymbology();

        /// <summary>
        /// Sets the symbology on the viewport
        /// </summary>
        void SetSymbology(TransparentColor lineColor, TransparentColor fillColor, int lineWidthPixels, uint lineCodeValue);

        /// <summary>
        /// Sets the highlight symbology on the viewport
        /// </summary>
        void SetHighlightSymbology();

        /// <summary>
        /// The transformation from NPC to View.
        /// </summary>
        /// <param name="npcPt">Npc point to transform.</param>
        /// <returns>
        /// Transformed view point.
        /// </returns>
        DPoint3d NpcToView(DPoint3d npcPt);

        /// <summary>
        /// The transformation from View to NPC.
        /// </summary>
        /// <param name="viewPt">View point to transform.</param>
        /// <returns>
        /// Transformed Npc point.
        /// </returns>
        DPoint3d ViewToNpc(DPoint3d viewPt);

        /// <summary>
        /// Converts Npc points to Root coordinates.
        /// </summary>
        /// <param name="npcPt">The Npc point to convert.</param>
        /// <returns>The Root coordinate point.</returns>
        DPoint3d NpcToRoot(DPoint3d npcPt);

        /// <summary>
        /// Converts Root points to Npc coordinates.
        /// </summary>
        /// <param name="rootPt">The Root point to convert.</param>
        /// <returns>The Npc coordinate point.</returns>
        DPoint3d RootToNpc(DPoint3d rootPt);

        /// <summary>
        /// Converts Root points to View coordinates.
        /// </summary>
        /// <param name="rootPt">The Root point to convert.</param>
        /// <returns>The View coordinate point.</returns>
        DPoint3d RootToView(DPoint3d rootPt);

        /// <summary>
        /// Converts Root points to View coordinates.
        /// </summary>
        /// <param name="rootPt">The Root point to convert.</param>
        /// <returns>The View coordinate point.</returns>
        DPoint2d RootToView2d(DPoint3d rootPt);

        /// <summary>
        /// Converts View points to Root coordinates.
        /// </summary>
        /// <param name="viewPt">The View point to convert.</param>
        /// <returns>The Root coordinate point.</returns>
        DPoint3d ViewToRoot(DPoint3d viewPt);

        /// <summary>
        /// Converts Active points to View coordinates.
        /// </summary>
        /// <param name="activePt">The Active point to convert.</param>
        /// <returns>The View coordinate point.</returns>
        DPoint3d ActiveToView(DPoint3d activePt);

        /// <summary>
        /// Converts View points to Active coordinates.
        /// </summary>
        /// <param name="viewPt">The View point to convert.</param>
        /// <returns>The Active coordinate point.</returns>
        DPoint3d ViewToActive(DPoint3d viewPt);

        /// <summary>
        /// Converts Active points to Root coordinates.
        /// </summary>
        /// <param name="activePt">The Active point to convert.</param>
        /// <returns>The Root coordinate point.</returns>
        DPoint3d ActiveToRoot(DPoint3d activePt);

        /// <summary>
        /// Converts Root points to Active coordinates.
        /// </summary>
        /// <param name="rootPt">The Root point to convert.</param>
        /// <returns>The Active coordinate point.</returns>
        DPoint3d RootToActive(DPoint3d rootPt);

        /// <summary>
        /// Converts View points to Screen coordinates.
        /// </summary>
        DPoint3d ViewToScreen(DPoint3d viewPt);

        /// <summary>
        /// Converts Screen points to View coordinates.
        /// </summary>
        DPoint3d ScreenToView(DPoint3d screenPt);

        /// <summary>
        /// Converts a point in meters to UORs
        /// </summary>
        DPoint3d FullMetersToUors(DPoint3d metPt);

        /// <summary>
        /// Converts a point in UORs to meters
        /// </summary>
        DPoint3d FullUorsToMeters(DPoint3d uorPt);

        /// <summary>
        /// Gets the scale of the viewport
        /// </summary>
        DPoint3d Scale { get; }

        /// <summary>
        /// Mark the view as needing to redraw
        /// </summary>
        void SetNeedsRefresh();

        /// <summary>
        /// Gets the rotation matrix
        /// </summary>
        DMatrix3d RotationMatrix { get; }

        /// <summary>
        /// Gets the origin for the IViewport
        /// </summary>
        DPoint3d Origin { get; }

        /// <summary>
        /// Gets the IViewport's range in the view
        /// </summary>
        DRange3d ViewRange { get; }

        /// <summary>
        /// Gets the view delta
        /// </summary>
        DPoint3d Delta { get; }

        /// <summary>
        /// Gets the active Z.
        /// </summary>
        double ActiveZ { get; }

        /// <summary>
        /// Gets the current background color for this viewport.
        /// </summary>
        TransparentColor BackgroundColor { get; }

        /// <summary>
        /// Gets the contrast to background color for this viewport.
        /// </summary>
        TransparentColor ContrastToBackgroundColor { get; }

        /// <summary>
        /// Adjusts the specified color so that it has contrast with another color.
        /// </summary>
        TransparentColor AdjustColorForContrast(TransparentColor thisColor, TransparentColor againstColor);

        /// <summary>
        /// Gets a standard menu color.
        /// </summary>
        /// <param name="menuNumber">The color index.</param>
        TransparentColor GetMenuColor(int menuNumber);

        /// <summary>
        /// Gets the view output interface.
        /// </summary>
        IViewOutput ViewOutput { get; }

        /// <summary>
        /// Fit the view to content
        /// </summary>
        void FitContent();

        /// <summary>
        /// Change the Viewport so that an area is visible, as defined
        /// by lower left and upper right corner points.
        /// </summary>
        /// <param name="min">Lower left corner.</param>
        /// <param name="max">Upper right corner.</param>
        void ChangeAreaFromFit(DPoint3d min, DPoint3d max);

        /// <summary>
        /// Updates the viewport
        /// </summary>
        void Update();

        /// <summary>
        /// Gets the nominal view rotation setting.
        /// </summary>
        ViewRotationType ViewRotation { get; }

        /// <summary>
        /// Gets the view area from the given range.
        /// </summary>
        /// <param name="range">The range.</param>
        /// <param name="viewRange">Output: range converted to view space.</param>
        /// <returns>True if the range is in the viewport.</returns>
        bool GetRangeInViewportFromRange(DRange3d range, out DRange3d viewRange);

        /// <summary>
        /// Begins the cache element. Call EndCacheElement on the returned interface when finished.
        /// </summary>
        /// <returns>An ICachedDraw interface usable for generating cached elements.</returns>
        ICachedDraw BeginCacheElement();

        /// <summary>
        /// Deletes the cached element.
        /// </summary>
        /// <param name="elem">The cached element to be deleted.</param>
        void DeleteCacheElement(QvElem elem);

        /// <summary>
        /// Gets/Sets a boolean indicating whether or not the viewport is on.
        /// </summary>
        bool IsOn { get; set; }

        /// <summary>
        /// Gets the DPI of this viewport.
        /// </summary>
        int ViewportDPI { get; }

        /// <summary>
        /// Gets the map from the root coordinate system to the view coordinate system for this viewport.
        /// </summary>
        DMap4d RootToViewMap { get; }

        /// <summary>
        /// Gets the current view flags.
        /// </summary>
        ViewPortFlags GetViewFlags();

        /// <summary>
        /// Update the active view flags.
        /// </summary>
        /// <param name="vpFlags">New flags.</param>
        void SetViewFlags(ref ViewPortFlags vpFlags);

        /// <summary>
        /// Gets whether the viewport is 3D
        /// </summary>
        bool Is3d{get;}

        /// <summary>
        /// Gets the native handle.
        /// </summary>
        IntPtr Native { get; }

        /// <summary>
        /// Gets the root model associated with this <see cref="IViewport"/>.
        /// </summary>
        object RootModel
            {
            // This is returned as a plain object in the same way as CurrentModel on the view
            // context.
            get;
            }

        /// <summary>
        /// Gets the size of pixel at specified point.
        /// </summary>
        /// <param name="pt">The point.</param>
        /// <returns>
        /// Size of pixel.
        /// </returns>
        double GetPixelSizeAtPoint(DPoint3d pt);

        /// <summary>
        /// Check if viewport contains input point
        /// </summary>
        /// <param name="pt">The point.</param>
        bool IsPointVisible(DPoint3d pt);
        }

    /// <summary>
    /// An exported interface for viewport update notifications
    /// </summary>
    public interface IViewMonitor
        {
        /// <summary>
        /// Called when the cursor enters a viewport.
        /// </summary>
        void OnViewEnter();

        /// <summary>
        /// Called when cursor leaves viewport.
        /// </summary>
        void OnViewExit();

        /// <summary>
        /// Called when the cursor moves.
        /// </summary>
        /// <param name="cursorEvent">The ButtonEvent.</param>
        void OnMotion(IButtonEvent cursorEvent);

        /// <summary>
        /// Called when the cursor is stationary.
        /// </summary>
        /// <param name="cursorEvent">The ButtonEvent.</param>
        void OnNoMotion(IButtonEvent cursorEvent);

        /// <summary>
        /// Called when a view change has occurred in the viewport.
        /// </summary>
        /// <param name="viewport">The changed viewport.</param>
        void OnViewChanged(IViewport viewport);

        /// <summary>
        /// Called when a viewport is opened.
        /// </summary>
        /// <param name="viewport">The new viewport.</param>
        void OnViewOpen(IViewport viewport);

        /// <summary>
        /// Called when a viewport is closed.
        /// </summary>
        /// <param name="viewport">The viewport that was closed.</param>
        void OnViewClose(IViewport viewport);

        /// <summary>
        /// Called when a viewport updates its title (useful for adding custom info to a viewports title).
        /// </summary>
        /// <param name="viewport">The viewport.</param>
        /// <param name="title">The title to be modified.</param>
        void OnGetViewTitle(IViewport viewport, ref string title);
        }

    /// <summary>
    /// An interface which derives from IViewMonitor. This extended inteface provides the
    /// OnPostViewInitialized method which is not present in IViewMonitor interface.
    /// </summary>
    public interface IViewMonitorExtended : IViewMonitor
        {
        /// <summary>
        /// Called after a viewport is created and it is initialized and opened.
        /// </summary>
        /// <param name="viewport">The new viewport.</param>
        void OnPostViewInitialized(IViewport viewport);
        }
    }
