/*
 * Provides an interactive drag manipulator for a single object, found by its object key, on top of
 * an object space. It gathers manipulator controls from the object's handler and its friends,
 * draws them in the active view grouped by selection state, hit-tests them on clicks, and passes
 * drag setup, start, move, end and cancel to the selected controls inside transient and dynamic
 * transactions. The expected order is OnCreateControls, then a select call, OnSetupDrag,
 * OnStartDrag, repeated OnDrag, and then OnEndDrag or OnCancelDrag; OnCleanupControls and Dispose
 * release editors, controllers and the object space. The nested cache merges regular and delayed
 * context-dependent controls, and the nested context wraps the object space and its transaction
 * state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Bentley.RalmeNo.Graphics;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.CadSystem.Interfaces;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Every explicit interface entry point is wrapped by ManagedCallBackWithRestart or
    /// ManagedVoidCallBackWithRestart, so exceptions go to ExceptionManager together with a handler
    /// that can queue a command restart or clear the global object space.
    /// </summary>
    internal class ComplexManipulatorBase : IObjectManipulator, IDragManipulator, IDisposable
    {
        private IManipulatorUtils m_utils;
        /// <summary>
        /// Number of controls that are selected or selection-locked, recounted by each select call;
        /// HasSelectedControls reports whether it is nonzero.
        /// </summary>
        private int m_numberSelected;
        /// <summary>
        /// Holds every control of the manipulated object; enumerating it yields the regular
        /// controls first and then the delayed, context-dependent ones.
        /// </summary>
        private ComplexManipulatorControlCache m_controls;
        /// <summary>
        /// Selected controls without their slaves, built lazily by LoadSelectedControls; drag
        /// notifications go only to this list.
        /// </summary>
        private IList<ManipulatorControl> m_finallySelectedControls;
        /// <summary>
        /// Screen and world points recorded at drag start; OnEndDrag compares the end point against
        /// both to tell a click from a real drag.
        /// </summary>
        private Point m_startScreenPoint;
        private DPoint3d m_startDragPoint;
        /// <summary>
        /// After the first full build this is true, so later OnCreateControls calls only restart
        /// editors; OnSelectControl clears it, and the next create call then rebuilds everything.
        /// </summary>
        private bool m_bRestartManipulators;
        private ComplexManipulatorObjectContext m_objectContext;
        private ActionMenuActivator m_actionMenuActivator;
        private ObjectKey m_ecKey;
        /// <summary>
        /// False until DrawInternal has resolved the context-dependent controls for a viewport;
        /// CleanupControls resets it so the next draw resolves them again.
        /// </summary>
        private bool m_controlInitialize;
        /// <summary>
        /// Point and result of the last OnSelectControl call, used to answer repeated calls for the
        /// same point without hit-testing again.
        /// </summary>
        private DPoint3d m_lastPointSelectControl;
        private bool m_lastResultSelectControl;
        /// <summary>
        /// View delta and origin from the last context resolution; when either changes (pan or
        /// zoom), DrawInternal resolves the context-dependent controls again.
        /// </summary>
        private DPoint3d m_lastDelta;
        private DPoint3d m_origin;
        /// <summary>
        /// True between OnStartDrag and the end or cancel of a drag; while it is set, the regular
        /// OnDraw is skipped and drawing happens in OnDrawDynamics.
        /// </summary>
        private bool m_inDrawDynamic;
        /// <summary>
        /// Controllers taken from the lightweight instances of the last build; they are disposed
        /// before each rebuild and on Dispose.
        /// </summary>
        private List<DomainObjectController> m_controllerList;

        /// <summary>
        /// Flags for CheckStopProcessingRule. Both are sticky during a single drag step and are
        /// reset at the start of each DoDragControl.
        /// </summary>
        private bool m_isRequiredRuleEvaluated;
        private bool m_hasMouseMoved;
        /// <summary>
        /// Cursor screen position taken at the start of each drag step; HasMouseMoved compares the
        /// current cursor against it.
        /// </summary>
        private Point m_mousePosition;

        private IViewManager m_viewManager;

        private IManipulatorUtils Utils
        {
            get
            {
                return m_utils;
            }
        }

        object IObjectManipulator.ManipulatedObject
        {
            get
            {
                return ManipulatedObject;
            }
        }

        internal object ManipulatedObject
        {
            get
            {
                // Looks the object up again on every access, so the result follows the current
                // contents of the object space and may be null once the object is gone.
                return m_objectContext.GetObjectFromObjectKey(m_ecKey);
            }
        }

        public ComplexManipulatorObjectContext ObjectContext
        {
            get
            {
                return m_objectContext;
            }
        }
        /// <summary>
        /// The current object tracker of disposing complex manipulator.
        /// </summary>
        internal static IObjectTracker ObjectTrackerOfDisposingComplexManipulator;

        /// <summary>
        /// The context starts out owning the object space, so Dispose of this manipulator disposes
        /// that space unless LeaveObjectSpaceOwnership is called first.
        /// </summary>
        internal ComplexManipulatorBase(ObjectHandlerManager objectHandlerManager, IObjectSpace objectSpace, ActionMenuActivator actionMenuActivator, ObjectKey ecTypedkey)
        {
            m_objectContext = new ComplexManipulatorObjectContext(objectSpace, objectHandlerManager);
            m_controls = new ComplexManipulatorControlCache(this);
            m_actionMenuActivator = actionMenuActivator;
            m_ecKey = ecTypedkey;
            // The view manager is used by DrawInternal to limit drawing to the active viewport.
            m_viewManager = ServiceManager.Instance.GetService<IViewManager>();
            m_controlInitialize = false;
        }

        /// <summary>
        /// Editors and controllers are released before the object context, which may dispose the
        /// object space they were built on.
        /// </summary>
        void IDisposable.Dispose()
        {
            ReleaseEditors();
            ReleaseControllers();
            m_objectContext.Dispose();
        }

        /// <summary>
        /// After this call, disposing the context no longer disposes the object space or detaches
        /// its instances.
        /// </summary>
        void IDragManipulator.LeaveObjectSpaceOwnership()
        {
            m_objectContext.LeaveObjectSpaceOwnership();
        }

        private ActionMenuActivator ActionMenuActivator
        {
            get
            {
                return m_actionMenuActivator;
            }
        }

        /// <summary>
        /// Disposes only the controls that are ECPropertyControl editors; other controls stay in
        /// the cache untouched.
        /// </summary>
        private void ReleaseEditors()
        {
            foreach (ManipulatorControl control in m_controls)
            {
                ECPropertyControl propertyEditor = control as ECPropertyControl;
                if (propertyEditor != null)
                {
                    propertyEditor.Dispose();
                }
            }
        }

        /// <summary>
        /// Safe to call before any build: the controller list is created lazily and may still be
        /// null.
        /// </summary>
        private void ReleaseControllers()
        {
            if (m_controllerList != null)
            {
                foreach (DomainObjectController controller in m_controllerList)
                {
                    controller.Dispose();
                }

                m_controllerList.Clear();
            }
        }

        /// <summary>
        /// Full rebuild: the context clears the cache and fills it for the object and its friends,
        /// while the ecInstances list is filled with the instances that were created.
        /// </summary>
        private void CreateOrUpdateManipulators()
        {
            ReleaseControllers();
            ECInstanceList ecInstances = new ECInstanceList();
            // The context keeps a reference to this ecInstances list, so the same list is later
            // used for context resolution and is detached and cleared on Dispose.
            m_objectContext.AddAllManipulatorControlsForObject(m_ecKey, m_controls, ecInstances);

            // Collect and store DomainObjectController in state attached to each LightweightInstance
            foreach (IECInstance instance in ecInstances)
            {
                LightweightInstance lwInstance = instance as LightweightInstance;
                if (lwInstance != null)
                {
                    // Only lightweight instances whose InstanceData is a DomainObjectController
                    // are tracked; all other instances are skipped.
                    DomainObjectController controller = lwInstance.InstanceData as DomainObjectController;
                    if (controller != null)
                    {
                        if (m_controllerList == null)
                        {
                            m_controllerList = new List<DomainObjectController>();
                        }
                        m_controllerList.Add(controller);
                    }
                }
            }
        }

        /// <summary>
        /// Resolves only the delayed, context-dependent controls for the viewport, leaving the
        /// regular controls in place. No cached draw element is passed.
        /// </summary>
        private void CreateManipulatorFromContext(ManipulatorDrawPurpose drawPurpose, IManipulatorUtils utils, IViewport vp)
        {
            ManipulatorContext context = new ManipulatorContext(drawPurpose, utils, vp, null, 50.0);
            m_objectContext.ResolveContextDependantControls(m_controls, context);
        }

        /// <summary>
        /// Runs a full rebuild followed by context resolution for one viewport; OnCancelDrag uses
        /// it with the Delete purpose after rolling back transients.
        /// </summary>
        private void CreateOrUpdateManipulators(ManipulatorDrawPurpose drawPurpose, IManipulatorUtils utils, IViewport vp)
        {
            CreateOrUpdateManipulators();
            CreateManipulatorFromContext(drawPurpose, utils, vp);
        }

        /// <summary>
        /// Stops at the first property editor whose Restart returns true; later editors are not
        /// restarted in that pass.
        /// </summary>
        private void RestartManipulators()
        {
            // restart in IECPropertyManipulator doesn't restart manipulator since propertyEditor rebuilds its edit control
            foreach (ManipulatorControl control in m_controls)
            {
                if (control is ECPropertyControl && (control as ECPropertyControl).Restart())
                {
                    return;
                }
            }
        }

        /// <summary>
        /// Draw path for the regular OnDraw call, using the stored utils and the Update purpose.
        /// </summary>
        private void DrawInternal(IViewport vp)
        {
            ManipulatorContext context = new ManipulatorContext(ManipulatorDrawPurpose.Update, Utils, vp, null, 50.0);
            DrawInternal(context);
        }

        /// <summary>
        /// Sorts every control into one of five buckets, or none, and then draws the buckets in
        /// order, so controls drawn later appear on top of earlier ones.
        /// </summary>
        private void DrawInternal(ManipulatorContext context)
        {
            IViewport vp = context.Viewport;
            // Draw manipualtor only for active view
            if (m_viewManager.ActiveViewport.ViewIndex != vp.ViewIndex)
            {
                // Any viewport other than the active one gets nothing drawn.
                return;
            }

            // editedInstances is created empty here, so in the branch below findContext starts
            // true and the instance-id lookups are skipped.
            SortedList<string, object> editedInstances = new SortedList<string, object>();
            // Context-dependent controls depend on the view, so they are resolved on the first
            // draw and again whenever the view delta or origin changes.
            if (!m_controlInitialize)
            {
                CreateManipulatorFromContext(ManipulatorDrawPurpose.Update, Utils, vp);
                m_lastDelta = vp.Delta;
                m_origin = vp.Origin;
                m_controlInitialize = true;
            }
            else if (!m_lastDelta.Equals(vp.Delta) || !m_origin.Equals(vp.Origin))
            {
                CreateManipulatorFromContext(ManipulatorDrawPurpose.Update, Utils, vp);
                m_lastDelta = vp.Delta;
                m_origin = vp.Origin;
            }

            // The numbered buckets match the drawing order further down: ReadOnly, NotPickable,
            // None, Locked, Hilite.
            List<ManipulatorControl> notSelProps = new List<ManipulatorControl>(); // 1
            List<ManipulatorControl> notSelPropsLocked = new List<ManipulatorControl>(); // 2
            List<ManipulatorControl> notSelPropsPassive = new List<ManipulatorControl>(); // 3
            List<ManipulatorControl> selected = new List<ManipulatorControl>(); // 4
            List<ManipulatorControl> lockedCtrls = new List<ManipulatorControl>(); // 5

            // Checks are tried in order and the first match continues to the next control. For
            // example, an unselected, visible, read-only control that is neither proximity-bound
            // nor pane-only lands in bucket 1. A ShowOnlyWhenSelected control that is neither
            // selected nor selected in the pane lands nowhere and is not drawn.
            foreach (ManipulatorControl control in m_controls)
            {
                bool showOnlyWhenSelected = control.ShowOnlyWhenSelected;
                bool selectedInPropertyPane = SelectedInPropertyPane(control);
                bool mouseIn = control.CursorIsInProximity;
                bool showWithCursorProximity = control.ShowWithCursorProximity;
                bool isSelected = control.IsSelected;
                bool isSelectedLocked = control.IsSelectedLocked;
                bool isReadOnly = control.IsReadOnly;
                bool isVisibleInViewport = control.IsVisible(vp);
                bool isPassive = control.IsPassive;

                // Bucket 1 takes unselected read-only controls that are visible, that show at all
                // times or are selected in the property pane, and that are not hidden by a cursor
                // proximity requirement.
                if (!showOnlyWhenSelected || selectedInPropertyPane)
                {
                    if (mouseIn || !showWithCursorProximity)
                    {
                        // draw above emphasis
                        if (!isSelected && !isSelectedLocked && isReadOnly)
                        {
                            if (isVisibleInViewport)
                            {
                                notSelProps.Add(control); continue;
                            }
                        }
                    }
                }

                // Buckets 2 and 3 take editable, unselected controls that are always shown;
                // passive ones go to the NotPickable bucket and the others to the None bucket.
                if (!showOnlyWhenSelected)
                {
                    if (mouseIn || !showWithCursorProximity)
                    {
                        // draw below emphasis
                        if (!isSelected && !isSelectedLocked && !selectedInPropertyPane && !isReadOnly)
                        {
                            bool findContext = editedInstances.Count == 0; // draw everything if nothing in property pane
                            if (!findContext)
                            {
                                string manipulatedObjectId =
                                    InstanceIdHelper.GetInstanceId(m_objectContext.GetObjectKeyFromObject(control.CreatedFor));
                                findContext = editedInstances.ContainsKey(manipulatedObjectId);
                                if (!findContext)
                                {
                                    string submanipulatedObjectId =
                                        InstanceIdHelper.GetInstanceId(m_objectContext.GetObjectKeyFromObject(control.ManipulatedObject));
                                    findContext = editedInstances.ContainsKey(submanipulatedObjectId);
                                }
                            }
                            if (findContext)
                            {
                                if (isVisibleInViewport)
                                {
                                    if (isPassive)
                                    {
                                        notSelPropsPassive.Add(control); continue;
                                    }
                                    else
                                    {
                                        notSelPropsLocked.Add(control); continue;
                                    }
                                }
                            }
                        }
                    }
                }

                // Bucket 4 takes controls selected only in the property pane; they are drawn with
                // the Locked state.
                if (mouseIn || !showWithCursorProximity)
                {
                    // selected in property page
                    if (!isSelected && !isSelectedLocked && selectedInPropertyPane && isVisibleInViewport)
                    {
                        selected.Add(control); continue;
                    }
                }

                // Any control that is selected or selection-locked and has not been placed yet is
                // highlighted, with no visibility or proximity check.
                if (isSelected || isSelectedLocked)
                {
                    lockedCtrls.Add(control);
                }
            }

            // draw in order
            foreach (var c in notSelProps)
            {
                c.OnDraw(context, ManipulatorDrawState.ReadOnly);
            }

            foreach (var c in notSelPropsPassive)
            {
                c.OnDraw(context, ManipulatorDrawState.NotPickable);
            }

            foreach (ManipulatorControl c in notSelPropsLocked)
            {
                c.OnDraw(context, ManipulatorDrawState.None);
            }

            foreach (ManipulatorControl c in selected)
            {
                c.OnDraw(context, ManipulatorDrawState.Locked);
            }

            foreach (ManipulatorControl c in lockedCtrls)
            {
                c.OnDraw(context, ManipulatorDrawState.Hilite);
            }
        }


        /// <summary>
        /// Runs method through ExceptionManager, passing retValue as the fallback result and a
        /// handler delegate. When the handler is invoked it may queue a command restart keyin and
        /// may clear the global object space, depending on the two flags. The compiler fills in the
        /// caller member, file and line.
        /// </summary>
        private T ManagedCallBackWithRestart<T>(Func<T> method, T retValue, bool restart, bool clearObjectSpace,
                                                    string message = "",
                                                    [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
                                                    [System.Runtime.CompilerServices.CallerFilePath] string sourceFilePath = "",
                                                    [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
        {
            return ExceptionManager.Instance.ManagedCallBackWithNativeHandler<T>(method,
                                      new VoidDelegate(
                                          () =>
                                          {
                                              if (restart)
                                              {
                                                  ObjectHandlerManager.Instance.InputManager.SendKeyinAsync("CIVILMSTN RESTARTCURRENTCOMMAND", InputQueuePosition.End);
                                              }
                                              if (clearObjectSpace)
                                              {
                                                  ObjectHandlerManager.Instance.ObjectSpace.ClearAll();
                                              }
                                          }),
                                          retValue, message, memberName, sourceFilePath, sourceLineNumber);
        }

        /// <summary>
        /// Void counterpart of ManagedCallBackWithRestart, with the same restart and
        /// clear-object-space handler.
        /// </summary>
        private void ManagedVoidCallBackWithRestart(VoidDelegate method, bool restart, bool clearObjectSpace,
                                                    string message = "",
                                                    [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
                                                    [System.Runtime.CompilerServices.CallerFilePath] string sourceFilePath = "",
                                                    [System.Runtime.CompilerServices.CallerLineNumber] int sourceLineNumber = 0)
        {
            ExceptionManager.Instance.ManagedVoidCallBackWithNativeHandler(method,
                                    new VoidDelegate(
                                            () =>
                                            {
                                                if (restart)
                                                {
                                                    ObjectHandlerManager.Instance.InputManager.SendKeyinAsync("CIVILMSTN RESTARTCURRENTCOMMAND", InputQueuePosition.End);
                                                }
                                                if (clearObjectSpace)
                                                {
                                                    ObjectHandlerManager.Instance.ObjectSpace.ClearAll();
                                                }
                                            }),
                                    message, memberName, sourceFilePath, sourceLineNumber);
        }

        /// <summary>
        /// While a drag is dynamic, drawing is skipped here because OnDrawDynamics already calls
        /// DrawInternal for each drag step.
        /// </summary>
        void IDragManipulator.OnDraw(IViewport vp)
        {
            ManagedVoidCallBackWithRestart(new VoidDelegate(
                () =>
                {
                    if (!m_inDrawDynamic)
                    {
                        DrawInternal(vp);
                    }
                }), false, false);
        }

        /// <summary>
        /// Only controls that implement IECPropertyManipulator can count as selected in the
        /// property pane; for any other control the stored flag is ignored.
        /// </summary>
        private bool SelectedInPropertyPane(ManipulatorControl control)
        {
            return control is IECPropertyManipulator && control.SelectedInPropertyPane;
        }

        /// <summary>
        /// Marks a property control as selected in the pane when the incoming value is primitive,
        /// has the same access string and belongs to the same class definition. A null value
        /// therefore clears the flag on every property control.
        /// </summary>
        void IObjectManipulator.OnPropertySelectedChanged(IECPropertyValue propertyValue,
                                             ECEnumerablePropertyDescriptor enumerablePropertyDescriptor)
        {
            foreach (ManipulatorControl control in m_controls)
            {
                if (control is IECPropertyManipulator)
                {
                    IECPropertyManipulator propertyManipulator = control as IECPropertyManipulator;
                    // Both instances are cast to LightweightInstance, so this comparison expects
                    // lightweight instances on both sides.
                    if ((propertyValue != null)
                        && propertyValue.IsPrimitive && (propertyValue.AccessString == propertyManipulator.PropertyValue.AccessString)
                        && (((LightweightInstance)propertyValue.Instance).ClassDefinition == ((LightweightInstance)propertyManipulator.PropertyValue.Instance).ClassDefinition))
                    {
                        control.SelectedInPropertyPane = true;
                    }
                    else
                    {
                        control.SelectedInPropertyPane = false;
                    }
                }
            }
        }
        /// <summary>
        /// Returns true only when the handler asked for the native manipulator and the cache has no
        /// regular controls, delayed controls or delayed providers.
        /// </summary>
        bool IObjectManipulator.GetHonorNativeManipulator()
        {
            return m_objectContext.HonorNativeManipulatorWhenNoOthers && !m_controls.HasControls;
        }

        void IDragManipulator.OnCleanupControls()
        {
            ManagedVoidCallBackWithRestart(new VoidDelegate(
                () =>
                {
                    CleanupControls();

                }), false, false);
        }

        /// <summary>
        /// Closes the editor forms, disposes the editors and empties the cache. m_controlInitialize
        /// is reset so that the next draw resolves the context controls again.
        /// </summary>
        private void CleanupControls()
        {
            // The static tracker is visible only while the forms close, so code reached from
            // CloseForm can find this manipulator's object space; the finally block clears it even
            // if a close throws.
            ObjectTrackerOfDisposingComplexManipulator = m_objectContext.ObjectTracker;
            try
            {
                foreach (ManipulatorControl control in m_controls)
                {
                    ECPropertyControl propertyEditor = control as ECPropertyControl;
                    if (propertyEditor != null)
                    {
                        propertyEditor.CloseForm();
                    }
                }
            }
            finally
            {
                ObjectTrackerOfDisposingComplexManipulator = null;
            }
            ReleaseEditors();
            m_numberSelected = 0;
            m_controlInitialize = false;
            m_controls.ClearAllControls();
            m_controls.ClearDelayedProviders();
        }

        /// <summary>
        /// The wrapper returns true if building the controls throws, and its handler flags ask for
        /// the global object space to be cleared but no command restart.
        /// </summary>
        bool IDragManipulator.OnCreateControls(IManipulatorUtils utils)
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnCreateControls(utils);
                }, true, false, true);
        }

        private void OrganizeManipulators(IViewport realVp)
        {
        }

        /// <summary>
        /// Hit test for one control. It rejects controls outside the view range or farther than
        /// PixelTestRange pixels on screen, then uses the control's own locate logic if it has one.
        /// Otherwise it updates cursor proximity and, for editable controls, draws the control into
        /// a temporary cached element and hit-tests that element.
        /// </summary>
        private bool DoTest(ManipulatorControl control, IButtonEvent ev)
        {
            int pixelRange = control.PixelTestRange;
            IViewport vp = ev.Viewport;
            // Only the XY extent of the view range is checked, so depth plays no part in this
            // early rejection.
            if (!vp.ViewRange.ContainsXY(control.Location))
            {
                return false;
            }
            // Both points are converted from meters to UORs and then to 2D view coordinates. For
            // example, with PixelTestRange 10, a control 12 pixels from the click fails here.
            DPoint2d screenPos = vp.RootToView2d(vp.FullMetersToUors(control.Location));
            DPoint2d testPos = vp.RootToView2d(vp.FullMetersToUors(ev.RealPoint));
            if (screenPos.Distance(testPos) > pixelRange)
            {
                return false;
            }

            // Locate controls return their own answer and skip the proximity update and the
            // draw-based hit test below.
            ILocateControl locateControl = control as ILocateControl;
            if (locateControl != null)
            {
                return locateControl.Locate(ev);
            }

            // Proximity is tried at the control location and then at its reference location, and
            // it is set as a side effect even when the method returns false.
            control.CursorIsInProximity = Utils.IsInProximity(control.Location, ev);

            if (!control.CursorIsInProximity)
            {
                control.CursorIsInProximity = Utils.IsInProximity(control.ReferenceLocation, ev);
            }

            // In a top view a 3D control counts as in proximity even when neither location
            // matched.
            if (!control.CursorIsInProximity && control.IsThreeD && vp.ViewRotation == ViewRotationType.Top)
            {
                control.CursorIsInProximity = true;
            }

            // Read-only controls can gain proximity but are never hit.
            if (control.IsReadOnly)
            {
                return false;
            }

            // The control is drawn with the TestElement purpose into a cache element, which is
            // deleted once the hit test has used it.
            ICachedDraw cached = vp.BeginCacheElement();
            ManipulatorContext context = new ManipulatorContext(ManipulatorDrawPurpose.TestElement, Utils, vp, cached, 50.0);

            control.OnDraw(context, ManipulatorDrawState.None);
            QvElem element = cached.EndCacheElement();
            bool res = Utils.DoQvElemHitTest(element, ev);
            vp.DeleteCacheElement(element);
            return res;
        }

        /// <summary>
        /// Returns the first control in enumeration order whose IsSelected is true, ignoring
        /// selection-locked controls, or null if there is none.
        /// </summary>
        private ManipulatorControl GetSelectedControl()
        {
            foreach (ManipulatorControl control in m_controls)
            {
                if (control.IsSelected)
                {
                    return control;
                }
            }
            return null;
        }

        /// <summary>
        /// Stores the utils that drawing and hit testing use later, and resets the selection count
        /// before building or restarting.
        /// </summary>
        private bool OnCreateControls(IManipulatorUtils utils)
        {
            m_utils = utils;
            m_numberSelected = 0;
            ExceptionManager.Instance.ForceDisplayNextDebugWarningDialog();
            // After the first full build only the editors are restarted; OnSelectControl clears
            // the flag, and the next call then rebuilds from scratch.
            if (m_bRestartManipulators)
            {
                RestartManipulators();
            }
            else
            {
                CreateOrUpdateManipulators();
                m_bRestartManipulators = true;
            }

            return true;
        }


        /// <summary>
        /// Failures report no selection, and the handler neither restarts the command nor clears
        /// the object space.
        /// </summary>
        bool IDragManipulator.OnSelectControl(IButtonEvent ev)
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnSelectControl(ev);
                }, false, false, false);
        }



        /// <summary>
        /// Single selection: only the first editable control hit at the point becomes selected, any
        /// other selected control is deselected and its action menu closed, and locked controls
        /// stay counted.
        /// </summary>
        private bool OnSelectControl(IButtonEvent ev)
        {
            // A repeated call for the same world point returns the cached result without
            // hit-testing again or changing the selection.
            if (m_lastPointSelectControl.Equals(ev.RealPoint))
            {
                return m_lastResultSelectControl;
            }
            m_lastPointSelectControl = ev.RealPoint;
            // Clearing the restart flag means the next OnCreateControls rebuilds the controls
            // instead of only restarting editors.
            m_bRestartManipulators = false;
            m_numberSelected = 0;
            bool firstOne = true;
            foreach (ManipulatorControl control in m_controls)
            {
                if (!control.IsReadOnly)
                {
                    // Once firstOne is false, DoTest is not called for the remaining controls, so
                    // their proximity is not updated in this pass.
                    if (firstOne && DoTest(control, ev))
                    {
                        if (!control.IsSelected)
                        {
                            control.ShowActionMenu(this.ActionMenuActivator, ev);
                            control.IsSelected = true;
                        }
                        firstOne = false;
                    }
                    else if (control.IsSelected)
                    {
                        // The action menu is closed before the selection flag is cleared,
                        // mirroring the show-then-select order above.
                        control.CloseActionMenu(this.ActionMenuActivator);
                        control.IsSelected = false;
                    }

                    if (control.IsSelected || control.IsSelectedLocked)
                    {
                        m_numberSelected++;
                    }
                }
            }

            // The cached result holds for the cached point until a different point arrives.
            m_lastResultSelectControl = (m_numberSelected != 0);
            return m_lastResultSelectControl;
        }

        /// <summary>
        /// Failures report no selection, and the handler flags ask for the object space to be
        /// cleared.
        /// </summary>
        bool IDragManipulator.OnMultiSelectControls(IButtonEvent ev, SelectionMode mode)
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnMultiSelectControls(ev, mode);
                }, false, false, true);
        }

        /// <summary>
        /// Toggles the locked selection of every control that DoTest hits, read-only controls
        /// included, then counts selected or locked controls; for example, clicking a locked
        /// control unlocks it.
        /// </summary>
        private bool OnMultiSelectControls(IButtonEvent ev, SelectionMode mode)
        {
            m_numberSelected = 0;
            foreach (ManipulatorControl control in m_controls)
            {
                if (DoTest(control, ev))
                {
                    // Unlike single selection, every hit control is toggled, not just the first
                    // one.
                    control.IsSelectedLocked = !control.IsSelectedLocked;
                }
                if (control.IsSelected || control.IsSelectedLocked)
                {
                    m_numberSelected++;
                }
            }
            return m_numberSelected != 0;
        }

        bool IDragManipulator.HasSelectedControls()
        {
            return m_numberSelected != 0;
        }

        /// <summary>
        /// An exception yields an empty description.
        /// </summary>
        string IDragManipulator.OnGetDescription()
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnGetDescription();
                }, string.Empty, false, true);
        }

        /// <summary>
        /// Uses the first plainly selected control; locked-only selections give an empty string.
        /// </summary>
        private string OnGetDescription()
        {
            ManipulatorControl control = GetSelectedControl();
            if (control != null)
            {
                return control.Description;
            }
            return "";
        }

        /// <summary>
        /// Does nothing if the list already exists, so OnStartDrag and later steps reuse the list
        /// built during setup.
        /// </summary>
        private void LoadSelectedControls()
        {
            if (m_finallySelectedControls == null)
            {
                List<ManipulatorControl> selectedControls = new List<ManipulatorControl>();
                foreach (ManipulatorControl control in m_controls)
                {
                    if (control.IsSelected || control.IsSelectedLocked)
                    {
                        selectedControls.Add(control);
                    }
                }
                // Drops any selected control that is a slave of another selected control. For
                // example, if A and B are selected and B.IsSlaveOf(A), only A is kept and receives
                // drag notifications.
                m_finallySelectedControls = new List<ManipulatorControl>();
                foreach (ManipulatorControl control in selectedControls)
                {
                    bool doAdd = true;
                    foreach (ManipulatorControl otherControl in selectedControls)
                    {
                        if (control != otherControl && control.IsSlaveOf(otherControl))
                        {
                            doAdd = false;
                            break;
                        }
                    }

                    if (doAdd)
                    {
                        m_finallySelectedControls.Add(control);
                    }
                }
            }
        }

        /// <summary>
        /// A failure reports that no control took part in the setup.
        /// </summary>
        bool IDragManipulator.OnSetupDrag(IButtonEvent ev)
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnSetupDrag(ev);
                }, false, false, true);
        }



        /// <summary>
        /// Returns true if at least one of the final selected controls accepted NotifySetupDrag;
        /// every control gets the AccuDraw setup and the notification either way.
        /// </summary>
        private bool OnSetupDrag(IButtonEvent ev)
        {
            bool ret = false;
            // Clearing the list forces it to be rebuilt from the current selection flags.
            m_finallySelectedControls = null; // even though it has not changed...
            LoadSelectedControls();
            foreach (ManipulatorControl control in m_finallySelectedControls)
            {
                control.SetupForAccuDraw(m_utils);
                if (control.NotifySetupDrag(ev))
                {
                    ret = true;
                }
            }

            return ret;
        }

        /// <summary>
        /// The handler flags ask for the global object space to be cleared when the start fails.
        /// </summary>
        void IDragManipulator.OnStartDrag(IButtonEvent ev)
        {
            ManagedVoidCallBackWithRestart(new VoidDelegate(
                        () =>
                        {
                            OnStartDrag(ev);
                        }), false, true);
        }

        /// <summary>
        /// Sets the dynamic-draw flag first so that regular redraws stop, records the start points
        /// for click detection, and only after notifying the controls enters transient mode on the
        /// object space.
        /// </summary>
        private void OnStartDrag(IButtonEvent ev)
        {
            m_inDrawDynamic = true;
            LoadSelectedControls();
            m_startDragPoint = ev.RealPoint;
            m_startScreenPoint = ev.ScreenPoint;
            foreach (ManipulatorControl control in m_finallySelectedControls)
            {
                control.NotifyStartDrag(ev);
            }
            m_objectContext.StartTransientMode();
        }

        /// <summary>
        /// In debug mode the failure handler queues a command restart; any failure reports Success
        /// to the caller and passes a localized rule-evaluation message.
        /// </summary>
        DragErrorStatus IDragManipulator.OnDrag(IButtonEvent ev)
        {
            // This flag is passed as the restart argument, not as the clear-object-space argument.
            bool clearObjectSpaceInDebugModeOnly = false;
            if (ExceptionManager.Instance.InDebugMode)
            {
                clearObjectSpaceInDebugModeOnly = true;
            }
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnDrag(ev);
                }, DragErrorStatus.Success, clearObjectSpaceInDebugModeOnly, false,
                 StringLocalizer.Instance.GetLocalizedString("ErrorInRuleEvaluationOnDynamics"));
        }

        /// <summary>
        /// Always reports Success; a failure inside DoDragControl only ends that drag step early.
        /// </summary>
        private DragErrorStatus OnDrag(IButtonEvent ev)
        {
            DoDragControl(ev);
            return DragErrorStatus.Success;
        }

        /// <summary>
        /// The handler flags ask for the object space to be cleared if the cancel fails.
        /// </summary>
        void IDragManipulator.OnCancelDrag(IButtonEvent ev)
        {
            ManagedVoidCallBackWithRestart(new VoidDelegate(
                        () =>
                        {
                            OnCancelDrag(ev);
                        }), false, true);
        }

        /// <summary>
        /// Expects m_finallySelectedControls to have been built during setup or start.
        /// </summary>
        private void OnCancelDrag(IButtonEvent ev)
        {
            m_inDrawDynamic = false;
            foreach (ManipulatorControl control in m_finallySelectedControls)
            {
                control.NotifyCancelDrag(ev);
            }
            m_objectContext.CancelTransientMode();
            // Rolling back transients can leave controls pointing at discarded state, so they are
            // rebuilt and resolved again with the Delete purpose.
            CreateOrUpdateManipulators(ManipulatorDrawPurpose.Delete, Utils, ev.Viewport);
        }

        /// <summary>
        /// Stops at the first control that returns a non-Success status and returns that status;
        /// later controls are not notified.
        /// </summary>
        private DragErrorStatus NotifyPreDragAll(IButtonEvent ev, bool lastDragPoint)
        {
            DragErrorStatus status = DragErrorStatus.Success;
            foreach (ManipulatorControl control in m_finallySelectedControls)
            {
                status = control.NotifyPreDrag(ev, lastDragPoint);
                if (status != DragErrorStatus.Success)
                {
                    break;
                }
            }
            return status;
        }


        /// <summary>
        /// Same early-stop loop as NotifyPreDragAll, telling the controls whether the call happens
        /// inside a dynamic transaction.
        /// </summary>
        private DragErrorStatus NotifyOnDragAll(IButtonEvent ev, bool lastDragPoint, bool inDynamicTransaction)
        {
            DragErrorStatus status = DragErrorStatus.Success;
            foreach (ManipulatorControl control in m_finallySelectedControls)
            {
                status = control.NotifyOnDrag(ev, lastDragPoint, inDynamicTransaction);
                if (status != DragErrorStatus.Success)
                {
                    break;
                }
            }
            return status;
        }

        /// <summary>
        /// Overload used for intermediate drag steps, without the dynamic-transaction argument.
        /// </summary>
        private DragErrorStatus NotifyOnDragAll(IButtonEvent ev, bool lastDragPoint)
        {
            DragErrorStatus status = DragErrorStatus.Success;
            foreach (ManipulatorControl control in m_finallySelectedControls)
            {
                status = control.NotifyOnDrag(ev, lastDragPoint);
                if (status != DragErrorStatus.Success)
                {
                    break;
                }
            }
            return status;
        }

        /// <summary>
        /// Status starts as Error, so a click with no selected control returns Error after
        /// cancelling transients.
        /// </summary>
        private DragErrorStatus OnEndDrag(IButtonEvent ev)
        {
            m_inDrawDynamic = false;
            DragErrorStatus status = DragErrorStatus.Error;
            DPoint3d endPoint = ev.RealPoint;
            // Same screen point and a world point within 1e-7 count as a click, which is sent to
            // the selected control as a double click instead of a drag end.
            if (ev.ScreenPoint.Equals(m_startScreenPoint) && m_startDragPoint.IsWithinTolerance(endPoint, 1e-7))
            {
                ManipulatorControl control = GetSelectedControl();
                if (control != null)
                {
                    control.NotifyDoubleClick(ev);
                    m_objectContext.PersistTransientsAndCloseTransaction();
                    status = DragErrorStatus.Success;
                }
                else
                {
                    // Nothing to click, so the transient changes are discarded rather than
                    // persisted.
                    m_objectContext.CancelTransientMode();
                }
            }
            else
            {
                // Final drag: a pre-drag pass, then a drag pass inside a dynamic transaction,
                // then, if that succeeded without a circular dependency, a second pass outside the
                // transaction.
                status = NotifyPreDragAll(ev, true);
                bool dynamicFailed = false;
                if (status == DragErrorStatus.Success)
                {
                    // OnEndDrag, try first with notification for controls that do different stuff in dynamics and final... not possible now since different controls may not have implemented it
                    m_objectContext.StartDynamicTransaction(null);
                    // The finally block makes sure the dynamic transaction is ended even if a
                    // control throws.
                    try
                    {
                        status = NotifyOnDragAll(ev, true, true);
                        if (m_objectContext.CurrentTransactionStatus == TransactionStatus.CircularDependency)
                        {
                            dynamicFailed = true;
                        }
                    }
                    finally
                    {
                        m_objectContext.EndDynamicTransaction();
                    }
                }
                // A circular dependency found in the dynamic pass skips the final pass, but the
                // transients are still persisted below.
                if (status == DragErrorStatus.Success && !dynamicFailed)
                {
                    status = NotifyOnDragAll(ev, true, false);
                }

                // Persisting runs for every non-click end, whatever the status, and also closes
                // the object-space transaction.
                m_objectContext.PersistTransientsAndCloseTransaction();
            }

            return status;
        }

        DragErrorStatus IDragManipulator.OnEndDrag(IButtonEvent ev)
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    return OnEndDrag(ev);
                }, DragErrorStatus.Error, false, false);
        }

        /// <summary>
        /// Modifier key changes during a drag are ignored by this manipulator.
        /// </summary>
        void IDragManipulator.OnDragModifierKeyTransition(bool wentDown, int key)
        {
            // we don't process this here
        }

        /// <summary>
        /// Compares the current cursor screen position with the one recorded at the start of the
        /// drag step; any change in X or Y counts as movement.
        /// </summary>
        private bool HasMouseMoved()
        {
            // Get new position
            Point newMousePosition = ObjectHandlerManager.Instance.InputManager.CursorPoint.ScreenPoint;

            // Compare x,y coords to see if mouse is really moving
            if (newMousePosition.X != m_mousePosition.X || newMousePosition.Y != m_mousePosition.Y)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Callback handed to the dynamic transaction. It returns true only after the manipulated
        /// object has shown up among the target changes (or no longer exists) and the cursor has
        /// moved since the step began. Both conditions are latched until the next step resets them.
        /// </summary>
        private bool CheckStopProcessingRule(object rule,
                                             IEnumerable<ObjectChangeInfo> targetChanges,
                                             IEnumerable<ObjectChangeInfo> changeEvents,
                                             int waveCount)
        {
            // A null manipulated object counts as evaluated at once; otherwise the targets are
            // compared by reference with the current object.
            if (!m_isRequiredRuleEvaluated)
            {
                if (ManipulatedObject == null)
                {
                    m_isRequiredRuleEvaluated = true;
                }
                else if (targetChanges != null)
                {
                    foreach (ObjectChangeInfo uniqueTarget in targetChanges)
                    {
                        if (uniqueTarget.CLRObject == ManipulatedObject)
                        {
                            m_isRequiredRuleEvaluated = true;
                            break;
                        }
                    }
                }
            }

            // Only check mouse position movement if conditions to stop haven't been met
            if (!m_hasMouseMoved)
            {
                // Once movement has been seen, the cursor is not polled again in this step.
                m_hasMouseMoved = HasMouseMoved();
            }

            return (m_isRequiredRuleEvaluated && m_hasMouseMoved);
        }

        /// <summary>
        /// One drag step: pre-drag check, reset of the stop flags, dynamic transaction with the
        /// stop callback, drag notifications, circular dependency check, transient drawing,
        /// property refresh, and dynamic drawing.
        /// </summary>
        private void DoDragControl(IButtonEvent ev)
        {
            // A pre-drag failure returns before any dynamic transaction is opened.
            if (NotifyPreDragAll(ev, false) != DragErrorStatus.Success)
            {
                return; // no transaction yet...
            }

            // Reset states for recursion control
            m_mousePosition = ObjectHandlerManager.Instance.InputManager.CursorPoint.ScreenPoint;
            // These resets must happen before the transaction starts, because
            // CheckStopProcessingRule reads them while rules run.
            m_isRequiredRuleEvaluated = false;
            m_hasMouseMoved = false;
            // The transaction is not ended in this method; PersistTransientsAndCloseTransaction
            // and CancelTransientMode both end it through EndDynamicTransaction.
            m_objectContext.StartDynamicTransaction(CheckStopProcessingRule);
            DragErrorStatus status = NotifyOnDragAll(ev, false);
            // A drag failure returns without drawing transients or refreshing controls for this
            // step.
            if (status != DragErrorStatus.Success)
            {
                return;
            }

            ISessionManager sessionManager = ServiceManager.Instance.GetService<ISessionManager>();

            // On a circular dependency an error message is shown and the controls are drawn with a
            // red marker at the cursor, skipping transients and the property refresh.
            if (m_objectContext.CurrentTransactionStatus == TransactionStatus.CircularDependency)
            {
                NotificationManager.OutputErrorMessage(StringLocalizer.Instance.GetLocalizedString("CircularDependencyDetected"));

                OnDrawDynamics(ev, true);
                return; // no point in continuing...
            }
            else
            {
                // An empty message clears any circular-dependency error left from an earlier step.
                NotificationManager.OutputErrorMessage("");
            }

            // draw all transients
            m_objectContext.DrawTransients(ev.Viewport);

            // make sure that the controls reflect the new state.
            Dictionary<string, ManipulatorControl> processedControl = new Dictionary<string, ManipulatorControl>();
            foreach (ManipulatorControl control in m_controls)
            {
                // Stops refreshing if the object context was disposed while the loop ran.
                if (m_objectContext.Disposed)
                {
                    break;
                }

                ECPropertyControl propertyContol = control as ECPropertyControl;
                // Only do it for visible controls.
                if (propertyContol != null && propertyContol.PropertyValue != null && control.IsVisible(ev.Viewport))
                {
                    // Key of instance id plus property name, so each property of each instance is
                    // refreshed once even when several controls share it.
                    string key = propertyContol.PropertyValue.Instance.InstanceId + "<>" + propertyContol.PropertyValue.Property.Name;
                    if (!processedControl.ContainsKey(key))
                    {
                        processedControl.Add(key, control);
                        // The ObjectHandlerManager handler is detached while the change is raised,
                        // so the refresh reaches the other listeners without that handler reacting
                        // to it, and is then attached again.
                        bool ifEventLinked = ObjectHandlerManager.GetIfEventLinked(propertyContol.PropertyValue.Instance);
                        if (ifEventLinked)
                            propertyContol.PropertyValue.Instance.ECPropertyValueChanged -= ObjectHandlerManager.ecInstance_ECPropertyValueChanged;
                        propertyContol.PropertyValue.Instance.OnECPropertyValueChanged(propertyContol.PropertyValue);
                        if (ifEventLinked)
                            propertyContol.PropertyValue.Instance.ECPropertyValueChanged += ObjectHandlerManager.ecInstance_ECPropertyValueChanged;
                    }
                }
            }

            // Passing false draws the controls without the circular-dependency marker.
            OnDrawDynamics(ev, false);
        }

        /// <summary>
        /// Draws every visible control in its dynamic form, optionally a red circle-and-triangle
        /// marker, and then the regular control drawing through DrawInternal with the same context.
        /// </summary>
        private void OnDrawDynamics(IButtonEvent ev, bool drawCicularDependency)
        {
            ManipulatorContext context = new ManipulatorContext(ManipulatorDrawPurpose.Update, Utils, ev.Viewport, null, 50.0);
            foreach (ManipulatorControl control in m_controls)
            {
                if (control.IsVisible(ev.Viewport))
                {
                    control.OnDrawDynamic(context, ManipulatorDrawState.None);
                }
            }

            // The marker size is fixed in screen terms: with Scale.X of 0.5 the radius is 15 / 0.5
            // = 30 world units, about 15 pixels. A zero X scale skips the marker.
            if (drawCicularDependency)
            {
                if (ev.Viewport.Scale.X != 0)
                {
                    double radiusX = 15 / ev.Viewport.Scale.X;
                    double radiusY = 15 / ev.Viewport.Scale.Y;

                    ev.Viewport.ViewDraw.SetSymbology(TransparentColor.Red, TransparentColor.Red, 3, 0);
                    ev.Viewport.ViewDraw.DrawArc2d(
                            new DEllipse3d(ev.RealPoint, DVector3d.UnitX * radiusX, DVector3d.UnitY * radiusY),
                        false,
                        false,
                        0.0);

                    double width = radiusX;
                    double height = radiusY;
                    // The triangle's base sits 2/5 of its width left of the cursor and it points
                    // right, with width radiusX and height radiusY.
                    DPoint3d point = new DPoint3d(ev.RealPoint.X - ((width * 2) / 5), ev.RealPoint.Y + radiusY - height / 2, 0);
                    DPoint3d[] points = new DPoint3d[]
                {
                    point, new DPoint3d(point.X, point.Y + height, 0), new DPoint3d(point.X + width, point.Y + (height / 2), 0)
                };

                    ev.Viewport.ViewDraw.DrawShape2d(points, true, 0);
                }
            }

            // Controls are drawn again here in their bucketed states, because the regular OnDraw
            // path is suppressed during the drag.
            DrawInternal(context);
        }
        /// <summary>
        /// Right clicks go only to the first plainly selected control; with none selected, or on
        /// failure, the result is false.
        /// </summary>
        bool IDragManipulator.OnRightClick(IButtonEvent ev)
        {
            return ManagedCallBackWithRestart(
                () =>
                {
                    ManipulatorControl control = GetSelectedControl();
                    if (control != null)
                        return control.NotifyRightClick(ev);
                    return false;
                }, false, false, false);
        }

        /// <summary>
        /// Control store with two lists and a provider map. The CreatingDelayedControls flag
        /// decides which list Add fills, so controls created during context resolution can be
        /// cleared without touching the regular ones.
        /// </summary>
        internal class ComplexManipulatorControlCache : IEnumerable<ManipulatorControl>
        {
            private IList<ManipulatorControl> m_controls;
            // if an object is changed be a deleted by a dynamic rule the whole thing crumbles. Think attaching plans object by removing plan. This keeps track 
            // of manipulators created during filter dynamics 
            private IList<ManipulatorControl> m_delayedControls;
            /// <summary>
            /// Providers of context-dependent controls, keyed by object reference;
            /// ResolveContextDependantControls processes them and then restores this set.
            /// </summary>
            private IDictionary<ObjectReference, ObjectHandler> m_delayedProviders;
            private bool m_creatingDelayedControls;
            private IObjectManipulator m_parent;

            public ComplexManipulatorControlCache(IObjectManipulator parent)
            {
                m_controls = new List<ManipulatorControl>();
                m_delayedControls = new List<ManipulatorControl>();
                m_delayedProviders = new Dictionary<ObjectReference, ObjectHandler>();
                m_parent = parent;
            }

            #region IEnumerable<ManipulatorControl>

            public bool CreatingDelayedControls
            {
                get
                {
                    return m_creatingDelayedControls;
                }

                set
                {
                    m_creatingDelayedControls = value;
                }
            }

            /// <summary>
            /// Every control added gets this cache's parent manipulator as its Parent, whichever
            /// list it lands in.
            /// </summary>
            public void Add(ManipulatorControl control)
            {
                if (!CreatingDelayedControls)
                {
                    m_controls.Add(control);
                }
                else
                {
                    m_delayedControls.Add(control);
                }

                control.Parent = m_parent;
            }

            /// <summary>
            /// When the same reference is added twice, the first handler is kept and the later one
            /// is ignored.
            /// </summary>
            public void Add(ObjectReference objectReference, ObjectHandler handler)
            {
                if (!m_delayedProviders.ContainsKey(objectReference))
                {
                    m_delayedProviders.Add(objectReference, handler);
                }
            }
            /// <summary>
            /// Clears both control lists but leaves the delayed providers; callers clear those
            /// separately.
            /// </summary>
            public void ClearAllControls()
            {
                m_controls.Clear();
                m_delayedControls.Clear();
            }

            public void ClearDelayedControls()
            {
                m_delayedControls.Clear();
            }

            /// <summary>
            /// Delayed providers count too, so an object whose controls come only from context
            /// providers still has controls.
            /// </summary>
            public bool HasControls
            {
                get
                {
                    return m_controls.Count + m_delayedControls.Count + m_delayedProviders.Count > 0;
                }
            }

            public bool HasDelayedProviders
            {
                get
                {
                    return m_delayedProviders.Count > 0;
                }
            }

            public IDictionary<ObjectReference, ObjectHandler> DelayedProviders
            {
                get
                {
                    return m_delayedProviders;
                }
            }

            public void ClearDelayedProviders()
            {
                m_delayedProviders.Clear();
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                foreach (ManipulatorControl control in m_controls)
                {
                    yield return control;
                }

                foreach (ManipulatorControl control in m_delayedControls)
                {
                    yield return control;
                }
            }

            /// <summary>
            /// Yields the regular controls and then the delayed ones; changing either list while
            /// enumerating will throw from List.
            /// </summary>
            System.Collections.Generic.IEnumerator<ManipulatorControl> System.Collections.Generic.IEnumerable<ManipulatorControl>.GetEnumerator()
            {
                foreach (ManipulatorControl control in m_controls)
                {
                    yield return control;
                }

                foreach (ManipulatorControl control in m_delayedControls)
                {
                    yield return control;
                }
            }

            #endregion
        }
        /// <summary>
        /// Wraps the object space with flags for transient mode and dynamic transactions, so ending
        /// or persisting can be called in any state. It also owns the space until ownership is
        /// given up.
        /// </summary>
        internal class ComplexManipulatorObjectContext : IDisposable
        {
            private ObjectHandlerManager m_objectHandlerManager;
            private IObjectSpace m_objectSpace;
            /// <summary>
            /// Set in the constructor and cleared only by LeaveObjectSpaceOwnership; Dispose acts
            /// only while it is true.
            /// </summary>
            private bool m_ownsObjectSpace;
            private bool m_disposed;
            /// <summary>
            /// Tracks whether transients and a dynamic transaction are active, so persist and end
            /// calls reach the object space only when there is something to close.
            /// </summary>
            private bool m_inTransients;
            private bool m_inDynamics;
            /// <summary>
            /// The list passed to the last AddAllManipulatorControlsForObject call; context
            /// resolution copies from it, and Dispose detaches and clears it.
            /// </summary>
            private ECInstanceList m_ecInstances;
            /// <summary>
            /// Keeps its last value when the object has no handler, and stays false if no handler
            /// was ever found.
            /// </summary>
            private bool m_honorNativeManipulatorWhenNoOthers;

            public ComplexManipulatorObjectContext(IObjectSpace objectSpace, ObjectHandlerManager objectHandlerManager)
            {
                m_objectHandlerManager = objectHandlerManager;
                m_objectSpace = objectSpace;
                m_ownsObjectSpace = true;
            }

            public IObjectTracker ObjectTracker
            {
                get
                {
                    return m_objectSpace;
                }
            }
            public void LeaveObjectSpaceOwnership()
            {
                m_ownsObjectSpace = false;
            }
            public bool HonorNativeManipulatorWhenNoOthers
            {
                get
                {
                    return m_honorNativeManipulatorWhenNoOthers;
                }
            }

            /// <summary>
            /// The flag is set even when the object space is null, so later persist and cancel
            /// calls stay consistent.
            /// </summary>
            public void StartTransientMode()
            {
                if (m_objectSpace != null)
                {
                    m_objectSpace.StartTransientMode();
                }
                m_inTransients = true;
            }

            /// <summary>
            /// Ends any open dynamic transaction before the transients are released.
            /// </summary>
            public void CancelTransientMode()
            {
                EndDynamicTransaction();
                if (m_objectSpace != null)
                {
                    m_objectSpace.ReleaseTransients();
                }
                m_inTransients = false;
            }

            /// <summary>
            /// Ends the dynamic transaction first, then persists transients and closes the
            /// transaction only if transient mode was entered.
            /// </summary>
            public void PersistTransientsAndCloseTransaction()
            {
                if (m_inDynamics)
                {
                    EndDynamicTransaction();
                }
                if (m_objectSpace != null && m_inTransients)
                {
                    m_objectSpace.PersistTransients();
                    // also to make proper undos
                    m_objectSpace.CloseCurrentTransaction();
                }
                m_inTransients = false;
            }

            /// <summary>
            /// The callback lets the object space ask whether processing can stop during the
            /// dynamic transaction.
            /// </summary>
            public void StartDynamicTransaction(CheckStopProcessingRule cspr)
            {
                if (m_objectSpace != null)
                {
                    m_objectSpace.StartDynamicTransaction(cspr);
                }
                m_inDynamics = true;
            }

            /// <summary>
            /// Ends the transaction on the object space only when one was started; otherwise it
            /// just clears the flag.
            /// </summary>
            public void EndDynamicTransaction()
            {
                if (m_objectSpace != null && m_inDynamics)
                {
                    m_objectSpace.EndDynamicTransaction();
                }
                m_inDynamics = false;
            }

            /// <summary>
            /// With no object space there is nothing to edit, so NoEdits is reported.
            /// </summary>
            public TransactionStatus CurrentTransactionStatus
            {
                get
                {
                    if (m_objectSpace != null)
                    {
                        return m_objectSpace.CurrentTransactionState.Status;
                    }
                    return TransactionStatus.NoEdits;
                }
            }

            public void DrawTransients(IViewport viewport)
            {
                if (m_objectSpace != null)
                {
                    m_objectHandlerManager.DrawTransients(m_objectSpace, viewport);
                }
            }

            public object GetObjectFromObjectKey(ObjectKey objectKey)
            {
                return m_objectHandlerManager.GetObjectFromObjectKey(m_objectSpace, objectKey);
            }

             public ObjectKey GetObjectKeyFromObject(object obj)
            {
                return m_objectHandlerManager.GetObjectKeyFromObject(m_objectSpace, obj);
            }
            /// <summary>
            /// Clears the cache, then fills it with the object's own controls and those of its
            /// friends, recording the created instances in ecInstances. If the object cannot be
            /// found, the cache is left empty.
            /// </summary>
            public void AddAllManipulatorControlsForObject(ObjectKey ecKey, ComplexManipulatorControlCache manipulator, ECInstanceList ecInstances)
            {
                manipulator.ClearAllControls();
                manipulator.ClearDelayedProviders();
                manipulator.CreatingDelayedControls = false;
                // The caller's list is stored by reference, so instances added by the handlers
                // below are also visible to the caller.
                m_ecInstances = ecInstances;

                object objectFromKey = GetObjectFromObjectKey(ecKey); // use object space to get cifObject.. cachekey is checked
                // A missing object returns before the handler flag is updated.
                if (objectFromKey == null) // nothing created yet
                {
                    return;
                }
                ObjectReference objectReference = new ObjectReference(m_objectSpace, ecKey);
                m_objectHandlerManager.AddManipulatorControlsOfObject(m_objectSpace, objectReference, manipulator, m_ecInstances);
                // This looks up the handler through the shared ObjectHandlerManager instance, not
                // through the manager held by this context.
                ObjectHandler handler = ObjectHandlerManager.Instance.GetObjectHandler(objectFromKey);
                if (handler != null)
                {
                    m_honorNativeManipulatorWhenNoOthers = handler.HonorNativeManipulatorWhenNoOthers(objectFromKey);
                }
                // Friends add their controls through the same cache and instance list, after the
                // object's own controls.
                FriendsManager.GetInstance().AddManipulatorControlOfFriends(m_objectSpace, objectReference, manipulator, m_ecInstances);
            }

            /// <summary>
            /// Rebuilds the delayed controls in rounds: providers registered so far add context
            /// controls, any providers newly registered in that round are processed next, and the
            /// loop ends when a round registers none. For example, with A registered, if A adds B
            /// and B adds nothing, the loop runs twice and the provider set is reset to just A.
            /// </summary>
            public void ResolveContextDependantControls(ComplexManipulatorControlCache manipulator, IManipulatorContext context)
            {
                ECInstanceList ecInstances = new ECInstanceList();
                // Instances from context resolution go into this local copy, so the stored list
                // keeps only the instances from the full build.
                ecInstances.AddRange(m_ecInstances);

                manipulator.ClearDelayedControls();
                manipulator.CreatingDelayedControls = true;
                try
                {
                    // already done controls() 
                    IDictionary<ObjectReference, ObjectHandler> processedProviders = new Dictionary<ObjectReference, ObjectHandler>(manipulator.DelayedProviders);
                    // Clearing before the first round means only providers registered during a
                    // round are seen by the next round.
                    manipulator.ClearDelayedProviders();
                    IDictionary<ObjectReference, ObjectHandler> providers = new Dictionary<ObjectReference, ObjectHandler>(processedProviders);
                    while (providers.Count != 0)
                    {
                        foreach (KeyValuePair<ObjectReference, ObjectHandler> kvp in providers)
                        {
                            ObjectReference objectKey = kvp.Key;
                            ObjectHandler provider = kvp.Value;
                            FriendsManager.GetInstance().AddContextManipulators(provider, m_objectSpace, objectKey, manipulator, ecInstances, context);
                        }
                        // Snapshot and clear before the next round, so providers added while
                        // iterating do not change the dictionary being enumerated.
                        providers = new Dictionary<ObjectReference, ObjectHandler>(manipulator.DelayedProviders);
                        manipulator.ClearDelayedProviders();
                    }
                    // Restores the original providers so that the next resolution, for example
                    // after a pan, starts from the same set.
                    foreach (KeyValuePair<ObjectReference, ObjectHandler> kvp in processedProviders)
                    {
                        manipulator.Add(kvp.Key, kvp.Value);
                    }
                }
                finally
                {
                    // The flag is reset in finally so that later Add calls go to the regular list
                    // even if a provider throws.
                    manipulator.CreatingDelayedControls = false;
                }
            }

            /// <summary>
            /// Does nothing unless this context still owns the object space and the global object
            /// space is not already disposed; Disposed becomes true only when this cleanup runs.
            /// </summary>
            public void Dispose()
            {
                if (m_ownsObjectSpace && !ObjectHandlerManager.Instance.ObjectSpaceDisposed)
                {
                    if (m_ecInstances != null)
                    {
                        foreach (IECInstance instance in m_ecInstances)
                        {
                            // Each recorded instance is detached from its object space before the
                            // space itself is disposed.
                            ObjectHandlerManager.RemoveAssociatedObjectSpace(instance);
                        }
                        m_ecInstances.Clear();
                    }

                    if (m_objectSpace != null)
                    {
                        m_objectSpace.Dispose();
                    }
                    m_disposed = true;
                }
            }

            public bool Disposed
            {
                get
                {
                    return m_disposed;
                }
            }
        }
    }
}
