using Bentley.RalmeNo.Graphics;
using System.Collections.Generic;

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Defines a common interface to interact with a locate tool.
    /// </summary>
    public interface ILocateManager
    {
        /// <summary>
        /// Call this method to request that a locate be performed - this is required if you have not accepted
        /// the button event as a MotionEvent in the ButtonEvent because the point is ambiguously located or you are
        /// not accepting the button event for some other reason.
        /// </summary>
        /// <param name="cantAcceptExplanation">
        /// if not null, this is the reason why the button event cannot be accepted. This is useful to display
        /// status text to the user about why a mouse event cannot be accepted.
        /// </param>
        /// <param name="newSearch">
        /// true means start a new search, ignore the current path
        /// </param>
        /// <param name="point">
        /// the point (in view coordinates) that is the center of the Aperture to search. This must match the
        /// b/ motionpoint from the ButtonEvent that is being accepted.
        /// </param>
        /// <param name="viewport">
        /// pointer to the Viewport where the motion event occurred. This is really optional and is only used
        /// to search for appropriate snaps (i.e. to account for snapping to annotation only in Views with no
        /// design file attached.)
        /// </param>
        /// <returns>
        /// the hit path located at or near the point.
        /// </returns>
        IHitPath DoLocateHitPath( out string cantAcceptExplanation, bool newSearch, DPoint3d point, IViewport viewport );

        /// <summary>  From the <see cref="CurrentPath"/> determine the correct Cursor and set it. </summary>
        void SetCursor();

        /// <summary>  To retrieve the current path - may be null. </summary>
        IDisplayPath CurrentPath { get; }

        /// <summary>  In case no path was accepted, this cursor shows why the locate was invalid. </summary>
        /// <param name="cantAcceptReason">An Explanation for the cursor</param>
        void ShowErrorExplanation( string cantAcceptReason );

        /// <summary>  Clear the current locate. </summary>
        void ClearLocate();

        /// <summary>  A function that a locate filter delegate to be called at the end of a locate. </summary>
        /// <param name="locateDelegate">The delegate to execute after locate has finished</param>
        void SetPostLocateDelegate( LocateDelegate locateDelegate );

        /// <summary>  Initializes the locate. </summary>
        /// <remarks>  This is typically called at InstallTool time because the current status of the
        ///             LocateReject property is stored at during this call.</remarks>
        void InitLocate();

        /// <summary>  Returns to "normal" locate mode. </summary>
        void SetNormal();
        /// <summary>
        /// Sets the command to allow to accept locked and "unhilited" elements that are not associated with component data.
        /// </summary>
        void SetAllowLocked();

        ///<summary>
        /// Sets the command to allow to accept locked and "unhilited" elements ( and AccuDraw items that are not associated with component data).
        ///</summary>
        void SetAllowLockedNoType();

        ///<summary>
        /// Sets the command to reject locked and "unhilited" elements ( and AccuDrawItems that are not associated with component data).
        ///</summary>
        void SetDisallowLockedNoType();

        ///<summary>
        /// Sets the command to accept locates of the specified types that are not managed by IComponentData, and indicates this should
        /// propagate to the command through LocateFilter callbacks.
        ///</summary>
        ///<param name="types">
        /// A set of MEL included types to accept for a locate procedure.
        /// </param>
        void SetAcceptedTypes(IEnumerable<System.Type> types);
        
        ///<summary>
        /// Sets the command to accept locates of the specified types that are not managed by IComponentData, and indicates this should
        /// propagate to the command through LocateFilter callbacks.
        ///</summary>
        ///<param name="types">
        /// A set of MEL included types to accept for a locate procedure.
        /// </param>
        ///<param name="acceptComplexComponents">
        ///If accept ComplexComponents is true and the prj is a cellhdr , chainheader or shapeheader then a locate event is fired to all complex components.
        ///</param>
        void SetAcceptedTypes(IEnumerable<System.Type> types, bool acceptComplexComponents);

        /// <summary>
        /// Normal locates (and AccuDraw locates in tentative mode) run on only certain models (typically the active model, any
        /// displayed reference models), as such, it is not possible to locate or snap to elements from unhilited reference models,
        /// or other active files.  Setting AllowActiveAndReferenceModels to true allows elements from any active model to be located
        /// and snapped to respectively.
        /// </summary>
        void SetAllowAllModels(bool allowAllModels);

        /// <summary>
        /// Normal locates and snaps run against the active model and reference models attached to the Model of the viewport.  Including other active models at this time will not work.
        /// This does not affect any locates done with a null viewport,  or any possibe AccuSnaps to data.
        /// </summary>
        void SetAllowActiveAndReferenceModels();
        /// <summary>
        /// Read-only here, so locate behavior changes only through the Set methods above.
        /// InitLocate stores the current LocateReject state, so it is called at tool install time;
        /// a later change to that state goes unseen until InitLocate runs again.
        /// </summary>
        bool IsUserLocateEnabled { get; }

        /// <summary>
        /// Reports whether the current tool is in a locate. This is separate from
        /// IsUserLocateEnabled and from CurrentPath, which may still be null.
        /// </summary>
        bool CurrentToolInLocate { get; }

        /// <summary>
        /// An integer tolerance. DoLocateHitPath takes its point in view coordinates, while
        /// IElementPicker.DoPickElements takes a world aperture as a double, so this value cannot
        /// be passed where a world distance is expected.
        /// </summary>
        int LocateTolerance { get; }

        /// <summary>
        /// show switches display of the locate circle with the cursor. SetCursor picks the cursor
        /// from CurrentPath.
        /// </summary>
        void SetLocateCircleDisplayCursor(bool show);

        /// <summary>  Returns the current IElementPicker instance. </summary>
        /// <returns>Enumerator of the hits near the given point.</returns>
        IElementPicker GetElementPicker();
    }
}
