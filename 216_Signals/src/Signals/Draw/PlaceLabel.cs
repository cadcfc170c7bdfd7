/*
 * Two-click tool that places a label cell for a signal. The first data click locates a signal
 * element and, after confirmation, deletes an existing label. It then builds the label cell
 * through LabelUtility, rotated to the active view, and starts dynamics, so OnDynamicFrame draws
 * that cell following the cursor. The second click moves the cell to the clicked point, adds it to
 * the model and attaches a label item type that stores the signal's element id. CellElement and
 * SignalItemType carry the state between the two clicks and are reset afterwards, so the next
 * click starts a new pick.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

using Common.Drawing;

using static Signals.Constants;

using Forms = System.Windows.Forms;

namespace Signals.Draw
{
    public class PlaceLabel : DgnElementSetTool
    {
        /// <summary>
        /// Set to true by SetupForLocate once the agenda holds an element; it only decides which
        /// prompt is shown.
        /// </summary>
        private bool UserFinishedSelectingElements { get; set; }
        private CellHeaderElement CellElement { get; set; }
        private SignalItemType SignalItemType { get; set; }
        /// <summary>
        /// Read once when the tool instance is created, so a border style saved from the settings
        /// form takes effect with the next instance.
        /// </summary>
        private BorderStyle LabelBorderStyle { get; } = (BorderStyle)Properties.Settings.Default.LabelBorderStyle;
        public PlaceLabel() : base(0, 0)
        {
            this.UserFinishedSelectingElements = false;
        }

        /// <summary>
        /// Reset restarts the tool instead of exiting it, and the new instance starts with no label
        /// under construction.
        /// </summary>
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            this.OnRestartTool();
            return true;
        }

        protected override bool DoGroups()
        {
            return false;
        }

        protected override bool NeedAcceptPoint()
        {
            return true;
        }

        protected override bool NeedPointForSelection()
        {
            return false;
        }

        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }

        protected override bool WantDynamics()
        {
            return true;
        }

        /// <summary>
        /// Handles only key code 8, and only when the agenda already holds an element, by
        /// refreshing the locate prompt and cursor.
        /// </summary>
        protected override bool OnModifierKeyTransition(bool wentDown, int key)
        {
            if (8 != key)
                return false;

            if (this.ElementAgenda.GetCount() < 1)
                return false;

            SetupForLocate();
            return true;
        }

        protected override bool WantAdditionalLocate(DgnButtonEvent ev)
        {
            // A null event counts as wanting more; otherwise holding Ctrl on a click adds to the
            // selection.
            if (null == ev)
                return true;

            return ev.IsControlKey;
        }

        protected override void SetupAndPromptForNextAction()
        {
            this.SetupForLocate();
        }

        protected override bool SetupForModify(DgnButtonEvent ev, bool isDynamics)
        {
            if (this.ElementAgenda.GetCount() < 1)
                return false;

            return true;
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            // A null CellElement marks the first click of a placement; otherwise the label is
            // already built and this click places it.
            if (null == this.CellElement)
            {
                HitPath hitPath = DoLocate(ev, true, 0);
                if (null == hitPath)
                    return false;

                Element element = hitPath.GetCursorElement();
                if (null == element)
                    return false;

                this.SignalItemType = SignalItemType.GetSignal(element);

                // Each LabelItemType whose Id equals the signal's element id is a candidate, and
                // the loop stops after deleting the first match.
                if (SignalItemType.HasLabel())
                {
                    if (MessageBox.Show("Placing label will delete existing label(s).  Continue?", "Warning", MessageBoxButtons.OKCancel) != DialogResult.OK)
                    {
                        // Cancelling clears the signal so the next click locates again.
                        SignalItemType = null;
                        return false;
                    }
                    List<LabelItemType> labels = LabelItemType.Query();
                    foreach (LabelItemType label in labels)
                    {
                        if (label.Id == element.ElementId)
                        {
                            label.DeleteFromModel();
                            break;
                        }

                    }
                }

                this.CellElement = LabelUtility.CreateLabel(SignalItemType, LabelBorderStyle);
                // Rotating by the active view rotation orients the label to the current view
                // before it is moved to its position.
                DTransform3d transform = new DTransform3d(LabelUtility.ActiveViewPortalRotation());
                TransformInfo transformInfo = new TransformInfo(transform);
                this.CellElement.ApplyTransform(transformInfo);

                BeginDynamics();

                Bentley.DgnPlatformNET.NotificationManager.OutputPrompt("Select placement data point.");
            }
            else
            {
                // Translates the cell by the click's coordinates, e.g. a click at (10, 5, 0)
                // shifts it by (10, 5, 0), the same offset OnDynamicFrame used for the preview.
                DVector3d movePoint = new DVector3d( new DPoint3d(), ev.Point );
                DTransform3d transform = DTransform3d.FromTranslation( movePoint );
                TransformInfo transformInfo = new TransformInfo( transform );
                this.CellElement.ApplyTransform( transformInfo );
                this.CellElement.AddToModel();

                // Runs while CellElement still refers to the placed cell; clearing both fields
                // afterwards returns the tool to its first-click state.
                AttachItemType();
                this.CellElement = null;
                SignalItemType = null;
            }

            return true;
        }

        protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;
            if (null == hitPath)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }

            int numElementPaths = hitPath.Count;
            Element element = hitPath.GetCursorElement();
            if (null == element)
            {
                cantAcceptReason = "There is no element at cursor.";
                return false;
            }

            SignalItemType signalItemType = SignalItemType.GetSignal(element);
            if (null == signalItemType)
            {
                cantAcceptReason = "This is not a Signal element.";
                return false;
            }
            return true;
        }

        protected override bool OnInstall()
        {
            SetElementSource(ElementSource.Pick);
            return true;
        }

        protected override void OnRestartTool()
        {
            InstallNewInstance();
        }

        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            // Each frame draws a temporary image shifted by the cursor position; the stored cell
            // itself is not moved until the placement click.
            if (null != this.CellElement)
            {
                DVector3d movePoint = new DVector3d(new DPoint3d(), ev.Point);

                RedrawElems redrawElems = new RedrawElems();
                redrawElems.SetDynamicsViewsFromActiveViewSet(Bentley.MstnPlatformNET.Session.GetActiveViewport());
                redrawElems.DrawMode = DgnDrawMode.TempDraw;
                redrawElems.DrawPurpose = DrawPurpose.Dynamics;
                redrawElems.Transform = DTransform3d.FromTranslation(movePoint);
                redrawElems.DoRedraw(this.CellElement);
            }
        }
        protected void SetupForLocate()
        {
            string prompt = string.Empty;
            bool locateEnabled = true;
            // An empty agenda prompts for a signal with locating on; otherwise the flag is set and
            // the prompt asks to accept with locating off.
            if (this.ElementAgenda.GetCount() < 1)
            {
                prompt = "Select signal";
                locateEnabled = true;
            }
            else
            {
                this.UserFinishedSelectingElements = true;
                if (this.UserFinishedSelectingElements)
                {
                    prompt = "Accept signal";
                    locateEnabled = false;
                }
                else
                {
                    prompt = "Select next signal or accept";
                    locateEnabled = true;
                }
            }

            // Snapping is enabled only while locating is off.
            Bentley.DgnPlatformNET.AccuSnap.SnapEnabled = !locateEnabled;
            SetLocateCursor(locateEnabled);
            Bentley.DgnPlatformNET.NotificationManager.OutputPrompt(prompt);
        }
        private void AttachItemType( )
        {
            // Links the new label to its signal by the signal's element id, with the border style
            // captured when the tool was created.
            LabelItemType labelItemType = new LabelItemType(this.CellElement);
            labelItemType.Attach( this.SignalItemType.ElementId, this.LabelBorderStyle );
        }
        public static void InstallNewInstance()
        {
            PlaceLabel tool = new PlaceLabel();
            tool.InstallTool();
        }
    }
}
