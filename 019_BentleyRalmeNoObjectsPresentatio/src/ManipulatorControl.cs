using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Abstract class representing an IObjectManipulator manipulator, 
    /// ManipulatorControls are the children of ComplexManipulatorBase manipulators
    /// </summary> 
    public abstract class ManipulatorControl
    {
        #region Constructors

        /// <summary>
        /// Create a ManipulatorControl
        /// </summary>
        protected ManipulatorControl()
        {
            // Runs a virtual from the base constructor, so an override sees its own fields before
            // its constructor body has set them.
            OnSetInPlaceActionList(m_inPlaceActionList);
        }

        /// <summary>
        /// Create a ManipulatorControl at a given location
        /// </summary>
        /// <param name="location">Initial location</param>
        /// <param name="description">Description to be displayed</param>
        protected ManipulatorControl(DPoint3d location, string description)
        {
            m_description = description;

            m_location = location;
            // A NaN Z becomes 0, so stored locations always have a usable height.
            if (Double.IsNaN(m_location.Z))
                m_location.Z = 0;

            // The reference keeps the raw location, so its Z may still be NaN.
            m_referenceLocation = location;

            OnSetInPlaceActionList(m_inPlaceActionList);
        }


        #endregion
        #region Protected Virtuals
        /// <summary>
        /// Sets the InPlaceActions
        /// </summary>
        /// <param name="inPlaceActionList"></param>
        protected virtual void OnSetInPlaceActionList(List<InPlaceAction> inPlaceActionList)
        {
        }

        #endregion
        #region Public Properties

        /// <summary>
        /// Indicates if the manipulator is selected in the Vertex List of the Property Pane. 
        /// </summary>
        public bool SelectedInPropertyPane
        {
            get { return m_selectedInPropertyPane; }
            set { m_selectedInPropertyPane = value; }
        }

        /// <summary>
        /// Manipulator does not response to events
        /// </summary>
        public bool IsReadOnly
        {
            get { return m_readOnly; }
            set { m_readOnly = value; }
        }

        /// <summary>
        /// Does not response dynamic updates or respond to Manipulator commands
        /// Does not generate drag or button events
        /// </summary>
        public bool IsPassive
        {
            get { return m_passive; }
            set { m_passive = value; }
        }

        /// <summary>
        /// Has this manipulator been selected by the selection queue?
        /// </summary>
        public bool IsSelected 
        {
            get { return m_selected; }
            internal set { m_selected = value; }
        }

        /// <summary>
        /// When is true, this manipulator allows more than one manipulator to be selected at the same time.
        /// </summary>
        public virtual bool AllowMultiSellect
        {
            get { return false; }
        }
        /// <summary>
        /// At least one manipulator is selected in this manipulator. 
        /// At this moment, the rest of manipulators are not selected.
        /// </summary>
        /// 
        public bool IsSelectedLocked
        {
            get { return m_selectedLocked; }
            // Locking only sticks on controls that allow multi-select; elsewhere it always reads
            // false.
            internal set { m_selectedLocked = value && AllowMultiSellect; }
        }

        /// <summary>
        /// Returns true if the description should be hidden from the display.
        /// Child ManipulatorControl overrides and returns true to hide the decription.
        /// </summary>
        /// <returns></returns>
        protected virtual bool HideDescription
        {
            get { return false; }
        }

        /// <summary>
        /// Get the string that will be displayed next to this manipulators icon in the Vertex List
        /// </summary>
        public string Description
        {
            get 
            {
                // A derived class can blank the text without losing the stored value.
                if (HideDescription)
                    return string.Empty;

                return m_description; 
            }
            set
            {
                m_description = value;
            }
        }

        /// <summary>
        /// Get/Set the location of this manipulator
        /// </summary>
        public DPoint3d Location
        {
            get { return m_location; }
            set
            {
                m_location = value;
                if (Double.IsNaN(m_location.Z))
                    m_location.Z = 0;
            }
        }

        /// <summary>
        /// Gets the original location of this manipulator. 
        /// </summary>
        public DPoint3d OriginalLocation
        {
            get { return m_originalLocation; }
        }

        /// <summary>
        /// The reference to the location
        /// </summary>
        public DPoint3d ReferenceLocation
        {
            get { return m_referenceLocation; }
            set { m_referenceLocation = value; }
        }

        /// <summary>
        /// Only show this manipulator when the parent is selected
        /// </summary>
        public bool ShowOnlyWhenSelected
        {
            get { return m_showOnlyWhenSelected; }
            set { m_showOnlyWhenSelected = value; }
        }

        /// <summary>
        /// Get/Set the ID of this Manipulator
        /// </summary>
        public object ID
        {
            get { return m_id; }
            set { m_id = value; }
        }

        /// <summary>
        /// The default is false return true if this manipulator can display 3d z data
        /// </summary>
        public virtual bool IsThreeD
        {
            get { return false; }
        }

        /// <summary>
        /// Get{Set the parent manipulator
        /// </summary>
        public IObjectManipulator Parent
        {
            get { return m_parent; }
            // A parent that is not a ComplexManipulatorBase is stored as null, so Parent and
            // ManipulatedObject then return null.
            internal set { m_parent = value as ComplexManipulatorBase; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Get the ECInstance that this manipulator is adjusting
        /// </summary>
        /// <returns>ECInstance</returns>
        public object ManipulatedObject
        {
            get
            {
                if (m_parent != null)
                    return m_parent.ManipulatedObject;

                return null;
            }
        }

        /// <summary>
        /// Who this manipulator was created for.
        /// Set if a 'assisted' manipulator should report back as being for a different manipulated object
        /// and hence be updated with the controlling manipulator.
        /// </summary>
        public object CreatedFor
        {
            // Falls back to the parent's object when no other owner was set.
            get { return m_createdFor ?? ManipulatedObject; }
        }

        /// <summary>
        /// Let the Manipulator controls know who it is being created for
        /// </summary>
        /// <param name="createdFor"></param>
        internal void SetCreatedFor(object createdFor)
        {
            m_createdFor = createdFor;
        }

        #endregion

        #region Cursor Proximity
        /// <summary>
        /// Only show this Manipulator when the cursor is near in drag mode
        /// </summary>
        public bool ShowWithCursorProximity
        {
            get { return m_showWithCursorProximity; }
            set { m_showWithCursorProximity = value; }
        }

        /// <summary>
        /// returns true if the cursor is near in drag mode
        /// </summary>
        public bool CursorIsInProximity
        {
            get { return m_cursorIsInProximity; }
            internal set { m_cursorIsInProximity = value; }
        }
        #endregion

        #region VirtualMethods

        #region Pre & Drag
        // These virtuals will be called when the 'drag' state of the manipulator occurs

        /// <summary>
        /// The virtual is called when a drag is initialized and called on each mouse move after the
        /// initial press, NOT on the mouse lift.
        /// </summary>
        /// <param name="ev"></param>
        /// <param name="lastDragPoint"></param>
        /// <returns></returns>
        protected virtual DragErrorStatus OnPreDrag(IButtonEvent ev, bool lastDragPoint)
        {
            return DragErrorStatus.Success;
        }

        /// <summary>
        /// The virtual is called on the mouse lift after a drag
        /// </summary>
        /// <param name="ev"></param>
        /// <param name="lastDragPoint"></param>
        /// <returns></returns>
        protected internal virtual DragErrorStatus OnDrag(IButtonEvent ev, bool lastDragPoint)
        {
            return DragErrorStatus.Success;
        }
        /// <summary>
        /// By default the dynamic-transaction flag is ignored and the two-argument overload runs.
        /// </summary>
        protected internal virtual DragErrorStatus OnDrag(IButtonEvent ev, bool lastDragPoint, bool isDynamicTransaction)
        {
            return OnDrag(ev, lastDragPoint);
        }

        #endregion

        /// <summary>
        /// Perform an action when this Manipulator is double clicked
        /// </summary>
        /// <param name="ev">The double click event</param>
        /// <returns></returns>
        public virtual bool OnDoubleClick(IButtonEvent ev)
        {
            return false;
        }

        #region Drawing
        private bool IsInsideViewPort(IViewport vp)
        {
            return vp.IsPointVisible(Location);
        }

        private static bool IsOneOf(ViewRotationType vr, ViewRotationType[] arrVr)
        {
            foreach (ViewRotationType item in arrVr)
            {
                if (vr == item)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Override and return true if this Manipulator is not visible when Drawn
        /// </summary>
        /// <param name="vp"></param>
        /// <returns></returns>
        public virtual bool IsVisible(IViewport vp)
        {
            if (!IsInsideViewPort(vp))
                return false;

            // 3D controls skip the zoom and view-rotation checks below.
            if (this.IsThreeD)
                return true; 	
            // The size is worked out once and cached; -1 marks it as not yet computed. A reference
            // element that later changes size is not picked up.
            if (m_referenceElementSize == -1)
                m_referenceElementSize = Math.Max(ReferenceElementSize, ASPECTABLE_VIEW_RATIO);                
            var sizeReferenceElement = m_referenceElementSize;

           
            // Does not allow showing the manipulator when
            // the viewport's range is bigger than the range of the reference
            // element times the ASPECTABLE_VIEW_RATIO value.
            if (vp.Delta.MagnitudeXY > ASPECTABLE_VIEW_RATIO * sizeReferenceElement)
                return false;

            // Hidden in any other view rotation, such as front or side elevations.
            if (!IsOneOf(vp.ViewRotation, new[] { ViewRotationType.Top, ViewRotationType.IsoLeft, ViewRotationType.IsoRight, ViewRotationType.IsoTopLeft, 
                ViewRotationType.IsoTopRight}))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Indicates how close the cursor needs to be in order to be considered to be near enough a manipulator.
        /// This value management an scale factor: actual range * view scale
        /// </summary>
        public virtual int PixelTestRange
        {
            // Given in pixels and scaled by the view, per the summary.
            get { return 200; }
        }

        /// <summary>
        /// The RS for the reference elmement's extent.
        /// </summary>
        protected virtual double ReferenceElementSize
        {
            get { return 0; }
        }

        /// <summary>
        /// Virtual for drawing this manipulator, usually handled by the Parent Manipulator
        /// </summary>
        /// <param name="context"></param>
        /// <param name="state"></param>
        public virtual void OnDraw(IManipulatorContext context, ManipulatorDrawState state)
        {
        }

        /// <summary>
        /// Virtual for drawing dynamics
        /// </summary>
        /// <param name="context">Current drawing context</param>
        /// <param name="state">Current drawing state</param>
        public virtual void OnDrawDynamic(IManipulatorContext context, ManipulatorDrawState state)
        {
        }
        #endregion

        /// <summary>
        /// Preform an action when this manipulator is right clicked
        /// </summary>
        public virtual bool OnRightClick(IButtonEvent ev)
        {
            return false;
        }

        /// <summary>
        /// Cancel dragging this manipulator
        /// </summary>
        /// <param name="ev">As passed in OnMouseDrag</param>
        public virtual void OnCancelDrag(IButtonEvent ev)
        {
        }

        /// <summary>
        /// Fires when the mouse goes down on the manipulator but before OnStartDrag
        /// </summary>
        public virtual bool OnSetupDrag(IButtonEvent ev)
        {
            return true;
        }

        /// <summary>
        /// Fires when the manipulator has been dragged.
        /// </summary>
        public virtual bool OnStartDrag(IButtonEvent ev)
        {
            return false;
        }

        /// <summary>
        /// Called when the accuDraw is in use and the assistance point has changed
        /// </summary>
        /// <param name="utils"></param>
        public virtual void SetupForAccuDraw(IManipulatorUtils utils)
        {
            utils.SetupForAccuDraw(false, false, Location);
        }
        #endregion

        #region Notify Virtual Methods

        // Methods to call derived classes on various user actions

        #region Drag & Pre

        internal void NotifyStartDrag(IButtonEvent ev)
        {
            // Records where the drag began so a cancel or comparison can go back to it.
            m_originalLocation = m_location;
            m_startDragPoint = ev.RealPoint;
            OnStartDrag(ev);
        }

        internal bool NotifySetupDrag(IButtonEvent ev)
        {
            // Also set here, since setup fires before start and may decide whether the drag goes
            // ahead.
            m_originalLocation = m_location;
            return OnSetupDrag(ev);
        }

        internal DragErrorStatus NotifyPreDrag(IButtonEvent ev, bool lastDragPoint)
        {
            return OnPreDrag(ev, lastDragPoint);
        }

        internal DragErrorStatus NotifyOnDrag(IButtonEvent ev, bool lastDragPoint)
        {
            return OnDrag(ev, lastDragPoint);
        }

        internal DragErrorStatus NotifyOnDrag(IButtonEvent ev, bool lastDragPoint, bool isDynamicTransaction)
        {
            return OnDrag(ev, lastDragPoint, isDynamicTransaction);
        }

        #endregion

        internal bool NotifyDoubleClick(IButtonEvent ev)
        {
            return OnDoubleClick(ev);
        }


        internal void NotifyDraw(IManipulatorContext context, ManipulatorDrawState state)
        {
            OnDraw(context, state);
        }

        internal bool NotifyRightClick(IButtonEvent ev)
        {
            return OnRightClick(ev);
        }

        internal void NotifyCancelDrag(IButtonEvent ev)
        {
            OnCancelDrag(ev);
        }

        #endregion

        #region Public virtual Methods

        /// <summary>
        /// Gets the state of this manipulator.
        /// </summary>
        /// <returns></returns>
        protected ManipulatorControlsSelectState GetState()
        {
            // Locked outranks Normal when both flags are set.
            ManipulatorControlsSelectState state = ManipulatorControlsSelectState.None;
            if (m_selected)
                state = ManipulatorControlsSelectState.Normal;
            if (m_selectedLocked)
                state = ManipulatorControlsSelectState.Locked;

            return state;
        }

        internal void ShowActionMenu(ActionMenuActivator actionMenuActivator, IButtonEvent ev)
        {
            // With no actions, or no activator, nothing is shown.
            if (actionMenuActivator != null && m_inPlaceActionList != null && m_inPlaceActionList.Count > 0)
            {
                actionMenuActivator.ShowActionMenu(ev.ScreenPoint, m_inPlaceActionList);
            }
        }

        internal void CloseActionMenu(ActionMenuActivator actionMenuActivator)
        {
            if (actionMenuActivator != null && m_inPlaceActionList != null && m_inPlaceActionList.Count > 0)
            {
                actionMenuActivator.CloseActionMenu();
            }
        }

        /// <summary>
        /// Used to move the Manipulator to the next Linestring
        /// </summary>
        /// <param name="first"></param>
        /// <param name="viewport"></param>
        /// <returns></returns>
        public virtual int MoveManipulator(bool first, IViewport viewport)
        {
            return 0;
        }

        /// <summary>
        /// Gets the size of tke reference element
        /// </summary>
        /// <param name="element">The reference element</param>
        /// <returns>The size of the reference element</returns>
        public static double GetReferenceElementSize(LinearElement element)
        {
            // A null element yields 50, the same floor IsVisible applies.
            if (element != null) // when the referens element is null, could not be determine the range.
            {
                DPoint3d lowPoint = element.Range.Low;
                DPoint3d highPoint = element.Range.High;
                // XY diagonal of the range; Z is ignored. For example a range from (0,0) to
                // (30,40) gives 50.
                return Math.Sqrt(Math.Pow(highPoint.X - lowPoint.X, 2) + Math.Pow(highPoint.Y - lowPoint.Y, 2));
            }
            return ASPECTABLE_VIEW_RATIO;
        }

        /// <summary>
        /// Gets the size of the reference element
        /// </summary>
        /// <param name="points">The array of points that represents the points of the reference element.</param>
        /// <returns>The size of the reference element</returns>
        protected double GetReferenceElementSize(DPoint3d[] points)
        {
            // An empty array leaves the extremes untouched, so the differences overflow and the
            // result is infinity, which never hides the control.
            double minX = double.MaxValue;
            double minY = double.MaxValue;
            double maxX = double.MinValue;
            double maxY = double.MinValue;
            foreach (DPoint3d point in points)
            {
                if (point.X < minX)
                    minX = point.X;
                if (point.Y < minY)
                    minY = point.Y;

                if (point.X > maxX)
                    maxX = point.X;
                if (point.Y > maxY)
                    maxY = point.Y;
            }

            return Math.Sqrt(Math.Pow(maxX - minX, 2) + Math.Pow(maxY - minY, 2));
        }

        #endregion

        #region Slave ManipulatorControl methods


        /// <summary>
        /// Tells the caller (ComplexManipulator) whether the this control should be the only one added to the Manipulator List.
        /// </summary>
        /// <param name="otherControl"></param>
        /// <returns></returns>
        protected internal virtual bool IsSlaveOf(ManipulatorControl otherControl)
        {
            return false;
        }


        #endregion
        #region Member
        private bool m_selected;
        private bool m_selectedLocked;
        private bool m_showOnlyWhenSelected;
        private string m_description;
        private DPoint3d m_location;
        private DPoint3d m_originalLocation;
        private object m_id;
        private bool m_readOnly;
        private bool m_passive;
        private ComplexManipulatorBase m_parent;
        private bool m_selectedInPropertyPane;
        private List<InPlaceAction> m_inPlaceActionList = new List<InPlaceAction>();
        private bool m_showWithCursorProximity;
        private bool m_cursorIsInProximity;
        private DPoint3d m_startDragPoint;
        /// <summary>
        /// Used both as the least reference size and as the view-to-element ratio in IsVisible.
        /// </summary>
        private const double ASPECTABLE_VIEW_RATIO = 50;
        private double m_referenceElementSize = -1;

        private DPoint3d m_referenceLocation;
        private object m_createdFor;

        /// <summary> The drag point in Real world coordinates </summary> 
        protected DPoint3d RealWorldStartDragPoint {  get { return m_startDragPoint; } }


        #endregion
    }
}
