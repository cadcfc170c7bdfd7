using System;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET;
using System.Windows.Forms;

namespace BraviLia
{
    /// <summary>
    /// Tool that places a label cell for a selected sign panel at a user-picked point.
    /// </summary>
    public class PlaceLabelPanel : DgnElementSetTool
    {
        /// <summary>
        /// Flow: the first data click picks a panel and builds the label. The second click places
        /// it at the pointer position and commits it.
        /// </summary>
        private Boolean UserFinishedSelectingElements { get; set; }
        private CellHeaderElement CellElement { get; set; }
        PanelItemType PanelItemType { get; set; }
        Element PanelElement { get; set; }
        Element AssemblyElement { get; set; }
        /// <summary>
        /// Constructor.
        /// </summary>
        public PlaceLabelPanel() : base(0, 0)
        {
            UserFinishedSelectingElements = false;
        }
        /// <summary>
        /// Allows the tool to reset. 
        /// </summary>
        /// <param name="ev">Button event</param>        
        protected override Boolean OnResetButton(DgnButtonEvent ev)
        {
            OnRestartTool();

            return true;
        }

        /// <summary>
        /// Returns whether this tool uses groups.
        /// </summary>
        /// <returns></returns>
        protected override Boolean DoGroups()
        {
            return false;
        }

        /// <summary>
        /// Specify that a data point is required to accept the element.
        /// </summary>
        /// <returns>Returns true if a data point is needed to accept the element.</returns>
        protected override Boolean NeedAcceptPoint()
        {
            return true;
        }

        /// <summary>
        /// Specify that a data point is not required to select an element..
        /// </summary>
        /// <returns>Returns false if a data point is not needed to select an element..</returns>
        protected override Boolean NeedPointForSelection()
        {
            return false;
        }

        /// <summary>
        /// Specify that the action does not allow the user-selected elements to be modified.
        /// </summary>
        /// <param name="element">User-selected element.</param>
        /// <returns></returns>
        public override StatusInt OnElementModify(Element element)
        {
            return Bentley.DgnPlatformNET.StatusInt.Error;
        }

        /// <summary>
        /// Specify that dynamics will be used for this tool.
        /// </summary>
        /// <returns></returns>
        protected override Boolean WantDynamics()
        {
            return true;
        }

        /// <summary>
        /// When user holds down a modifier key such as alt or cntl this action is called., source indicates if control or shift.
        /// </summary>
        /// <param name="wentDown"></param>
        /// <param name="key"></param>
        /// <returns></returns>
        protected override Boolean OnModifierKeyTransition(Boolean wentDown, int key)
        {
            // Only the Control key counts, and only once something is on the agenda.
            if ((int)ModifierKey.Control != key)
            {
                return false;
            }
            /* Don't enter more than once */
            if (ElementAgenda.GetCount() < 1)
            {
                return false;
            }
            SetupForLocate();
            return true;
        }


        protected override Boolean WantAdditionalLocate(DgnButtonEvent ev)
        {
            return (null == ev) ? true : ev.IsControlKey;
        }
        protected override void SetupAndPromptForNextAction()
        {
            SetupForLocate();
        }

        protected override Boolean SetupForModify(DgnButtonEvent ev, Boolean isDynamics)
        {
            if (ElementAgenda.GetCount() < 1)
            {
                return false;
            }

            return true;
        }

        int GetGGNumberFromPanelElement()
        {
            ElementId panelElementId = PanelElement.ElementId;
            // Goes through the DGN interop element to read the graphic group number, which is then
            // copied to the label.
            Bentley.Interop.MicroStationDGN.Element labelElement = ElementUtility.GetElementByID64((long)panelElementId);
            return labelElement.GraphicGroup;
        }

        Bentley.Interop.MicroStationDGN.Element ApplyGGToNetElement()
        {
            ElementId elementId = CellElement.ElementId;
            Bentley.Interop.MicroStationDGN.Element element = ElementUtility.GetElementByID64((long)elementId);
            // The label takes the panel's graphic group, so both are treated as one group. Rewrite
            // stores the change.
            element.GraphicGroup = GetGGNumberFromPanelElement();
            element.Rewrite();
            return element;
        }
        /// <summary>
        /// When placing a tool you can use the data button to locate then one or more subsequent data clicks to place / process the selected items..  This is the option you need to choose for locating a data point and then building based on that data point in relation to the element clicked.
        /// </summary>
        /// <param name="ev"></param>
        /// <returns></returns>
        protected override Boolean OnDataButton(DgnButtonEvent ev)
        {
            // CellElement being null means no label is pending yet, so this click is treated as
            // picking a panel.
            if (CellElement == null)
            {
                HitPath hitPath = DoLocate(ev, true, 0);
                if (hitPath == null)
                {
                    return false;
                }
                ///Search the hit path for the panel element
                for (int x = 0; x < hitPath.Count; x++)
                {
                    Element hitElement = hitPath.GetPathElement(x);
                    PanelItemType hitPanelItem = new PanelItemType(hitElement);
                    if (hitPanelItem.IsValid)
                    {
                        PanelElement = hitElement;
                        break;
                    }
                }
                if (PanelElement == null)
                {
                    return false;
                }
                AssemblyElement = hitPath.GetPathElement(0);
                PanelItemType = new PanelItemType(PanelElement);
                if (PanelItemType.HasLabel())
                {
                    if (Cadmanage.Properties.Settings.Default.userLabelWarning)
                    {
                        if (MessageBox.Show("Placing label will delete existing label(s).  Continue?",
                            "Warning", MessageBoxButtons.OKCancel) != System.Windows.Forms.DialogResult.OK)
                        {
                            // On cancel, the tool is returned to its panel-picking state and
                            // nothing is deleted.
                            PanelElement = null;
                            PanelItemType = null;
                            AssemblyElement = null;
                            return false;
                        }
                    }
                    // The existing labels are removed before the new one is built, so a panel
                    // keeps at most one label from this tool.
                    PeltelinSigns.DeleteLabelIdsFromDrawing((long)PanelElement.ElementId);
                }
                CellElement = LabelUtility.CreateLabelPanel(PanelItemType);
                DTransform3d rotation = new DTransform3d(LabelUtility.ActiveViewPortalRotation());
                // The cell is rotated while it is still at the origin. Both the dynamics and the
                // final click then only need to translate it.
                CellElement.ApplyTransform(new TransformInfo(rotation));

                BeginDynamics();
                NotificationManager.OutputPrompt("Select placement data point.");
            }
            else
            {
                // The cell was built at the origin, so the vector from the origin to the click
                // moves it exactly to the click.
                DTransform3d translation = DTransform3d.FromTranslation(new DVector3d(new DPoint3d(), ev.Point));
                CellElement.ApplyTransform(new TransformInfo(translation));
                CellElement.AddToModel();
                // The graphic group and item type need the element id assigned by AddToModel, so
                // both steps must come after it.
                ApplyGGToNetElement();
                AttachItemType();
                // Clearing these lets the next data click pick another panel.
                CellElement = null;
                PanelItemType = null;
            }
            return true;
        }
        /// <summary>
        /// Accepts the located element only if its path contains a panel.
        /// </summary>
        /// <param name="hitPath"></param>
        /// <param name="cantAcceptReason"></param>
        /// <returns></returns>
        protected override Boolean OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;

            if (null == hitPath)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }

            for (int i = 0; i < hitPath.Count; i++)
            {
                PanelItemType panelItemType = new PanelItemType(hitPath.GetPathElement(i));
                if (panelItemType.IsValid)
                {
                    return true;
                }
            }
            cantAcceptReason = "This is not a panel.";
            return false;
        }
        /// <summary>
        /// Action called when installing the tool
        /// </summary>
        /// <returns></returns>
        protected override Boolean OnInstall()
        {
            SetElementSource(Bentley.DgnPlatformNET.DgnElementSetTool.ElementSource.Pick);
            return true;
        }

        /// <summary>
        /// Action called restarting the tool.
        /// </summary>
        protected override void OnRestartTool()
        {
            InstallNewInstance();
        }

        /// <summary>
        /// Define the dynamics that will be shown prior to a commit.
        /// </summary>
        /// <param name="ev">Button event.</param>        
        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            if (CellElement != null)
            {
                // The preview moves the pending cell to the pointer each frame with a temporary
                // transform, so the element itself is not moved.
                DVector3d translation = new DVector3d(new DPoint3d(), ev.Point);

                RedrawElems redrawElems = new RedrawElems();
                redrawElems.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
                redrawElems.DrawMode = DgnDrawMode.TempDraw;
                redrawElems.DrawPurpose = DrawPurpose.Dynamics;
                redrawElems.Transform = DTransform3d.FromTranslation(translation);
                redrawElems.DoRedraw(CellElement);
            }
        }
        /// <summary>
        /// This method determines the prompts used
        /// </summary>
        protected void SetupForLocate()
        {
            string prompt = string.Empty;
            Boolean enableSnap = true;

            if (ElementAgenda.GetCount() < 1)
            {
                prompt = "Select panel";
                enableSnap = true;
            }
            else
            {
                // The flag is set just before it is tested, so "Accept panel" is always the prompt
                // shown once the agenda has elements.
                UserFinishedSelectingElements = true;
                if (UserFinishedSelectingElements)
                {
                    prompt = "Accept panel";
                    enableSnap = false;
                }
                else
                {
                    prompt = "Select next panel or accept";
                    enableSnap = true;
                }
            }

            // AccuSnap is turned on while the locate cursor is off, and turned off while picking.
            AccuSnap.SnapEnabled = !enableSnap;
            SetLocateCursor(enableSnap);
            NotificationManager.OutputPrompt(prompt);
        }

        private void AttachItemType()
        {
            PanelItemType panelItem = new PanelItemType();
            LabelItemType labelItem = new LabelItemType();
            panelItem.SetPropertiesIsReadOnly(false);
            labelItem.SetPropertiesIsReadOnly(false);
            // The label records the panel id, a "True" flag and the "PANEL" kind. The item types
            // are unlocked around the attach and locked again afterwards.
            new LabelItemType(CellElement).Attach(PanelItemType.Element.ElementId.ToString(), "True", "PANEL");
            panelItem.SetPropertiesIsReadOnly(true);
            labelItem.SetPropertiesIsReadOnly(true);
        }

        /// <summary>
        /// Installs a new instance of the tool.
        /// </summary>
        public static void InstallNewInstance()
        {
            PlaceLabelPanel newTool = new PlaceLabelPanel();
            newTool.InstallTool();
        }
    }
}
