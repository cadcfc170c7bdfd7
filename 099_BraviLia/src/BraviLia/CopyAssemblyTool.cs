/*
 * Implements an interactive MicroStation command that copies a sign assembly. The first data point
 * locates an element and gathers every element of its assembly. It sorts them into panel, post and
 * other lists, records their centers and their angles to the assembly's alignment, and starts
 * dynamics, where each frame hands the cursor point to CopyAssemblyToolTransformations for a
 * transient preview. Once dynamic elements exist, a data point copies the assembly, moves the
 * copies into place, imports their item data and rebuilds post labels; all steps share state
 * through Data, so locating must come first. A second pair of COM handlers places a post-count
 * text label next to a located assembly, passing the element ID through
 * PeltelinSigns.PanelLabelId.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Bentley.GeometryNET;
using Dralelin;
using Dralelin.Properties;
using Settings = Dralelin.Properties.Settings;
using static Bentley.Interop.MicroStationDGN.CommandStateLocate;
using static Bentley.Interop.MicroStationDGN.ElementMembersSignPlacement;

namespace BraviLia
{
    using MicroStationDGN = Bentley.Interop.MicroStationDGN;
    /// <summary>
    /// Runs as an element-set tool that neither modifies nor copies the located element itself,
    /// because IsModifyOriginal and WantMakeCopy both return false. All copying therefore happens
    /// explicitly in OnDataButton rather than through OnElementModify.
    /// </summary>
    public class CopyAssemblyTool : DgnElementSetTool
    {
        /// <summary>
        /// Per-instance state shared by locate, preview and placement; since restart installs a new
        /// instance, each restart begins with a fresh Data object.
        /// </summary>
        public CopyAssemblyToolData Data { get; } = new CopyAssemblyToolData();

        public CopyAssemblyTool()
        {
            
        }

        protected override string GetToolName()
        {
            return "Copy assemby";
        }

        protected override bool IsModifyOriginal()
        {
            return false;
        }

        public override bool WantMakeCopy()
        {
            return false;
        }

        // Have it so dynamics is always enabled
        protected override bool WantDynamics()
        {
            return true;
        }

        /// <summary>
        /// Executed when the tool is installed.
        /// </summary>
        protected override void OnPostInstall()
        {
            // Picking is enabled before the base install so the first data point goes through
            // locate, and AccuSnap locate and snap let the user pick the assembly by snapping.
            BeginPickElements();

            AccuSnap.LocateEnabled = true;
            AccuSnap.SnapEnabled = true;

            base.OnPostInstall();

            NotificationManager.OutputPrompt("Select an assembly");
        }

        public override StatusInt OnElementModify(Element element)
        {
            // not used because WantMakeCopy returns false
            // see http://communities.bentley.com/products/microstation/microstation_programming/f/39/p/83404/263266.aspx

            return StatusInt.Error;
        }

        protected override void OnRestartTool()
        {
            // A restart installs a new instance, discarding the collected Data, so the next data
            // point starts a new locate.
            InstallNewInstance();
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            // Highlights are removed before exiting so a reset leaves no temporary highlighting in
            // the drawing.
            PeltelinSigns.RemoveAllHighlightsFromDrawing();
            ExitTool();

            return true;
        }

        public static void InstallNewInstance()
        {
            // Installs a new tool instance, then blocks the calling thread for 3000 ms.
            new CopyAssemblyTool().InstallTool();
            System.Threading.Thread.Sleep(3000);
        }

        private bool IsAlignmentAndElementValid()
        {
            // True only when an alignment was found for the located assembly and it has an
            // element; every alignment lookup below depends on this.
            return Data.AlignmentFromProperty != null && Data.AlignmentFromProperty.Element != null;
        }

        private MicroStationDGN.Element GetAlignmentAsComElement()
        {
            if (!IsAlignmentAndElementValid())
            {
                return null;
            }

            // The alignment is fetched again as a COM element by its 64-bit ID because the
            // projection below uses the COM IntersectableElement interface.
            return ElementUtility.GetElementByID64((long)Data.AlignmentFromProperty.Element.ElementId, true);
        }

        /// <summary>
        /// Converts metres to master units, then scales by UORs per master unit; for example, 2 m
        /// with a one-metre master unit and 10000 UORs per master unit gives 20000.
        /// </summary>
        private double ConvertMasterToUor(double numberInMeters)
        {
            double uorsPerMasterUnit = SignsApp.microstation.ActiveModelReference.UORsPerMasterUnit;
            double masterUnit = PointUtility.ConvertMeterToMaster(numberInMeters);          
            return uorsPerMasterUnit * masterUnit;
        }

        /// <summary>
        /// Projects the point perpendicularly onto the alignment and takes Atan2 of the offset from
        /// the projected foot to the point; for example, a point at (5,3) projecting to (5,0) gives
        /// atan2(3,0) = 90°. Falls back to zero radians when no alignment is set or it is not
        /// intersectable.
        /// </summary>
        public Angle GetAngleFromPointToAlignment(DPoint3d point)
        {
            MicroStationDGN.Element alignmentElement = GetAlignmentAsComElement();

            if (alignmentElement == null)
            {
                return Angle.FromRadians(0);
            }

            MicroStationDGN.IntersectableElement intersectableElement = alignmentElement as MicroStationDGN.IntersectableElement;

            if (intersectableElement != null)
            {
                MicroStationDGN.Point3d startPoint = PointUtility.ConvertNetPoint3dToComPoint3d(PlacementGuide.FromUor(point));
                MicroStationDGN.Point3d snapPoint = intersectableElement.ProjectPointOnPerpendicular2(startPoint, SignsApp.microstation.Matrix3dIdentity());

                // The direction runs from the foot on the alignment toward the point, so points on
                // opposite sides of the alignment differ by 180°.
                return Angle.FromRadians(Math.Atan2(startPoint.Y - snapPoint.Y, startPoint.X - snapPoint.X));
            }

            return Angle.FromRadians(0);
        }

        /// <summary>
        /// Rebuilds the transient redraw target from the active viewport's view set, drawing in
        /// TempDraw mode for transient changes so the preview is temporary graphics.
        /// </summary>
        public void UpdateRedrawElemsForCopyPreview()
        {
            Data.RedrawElemsForCopyPreview = new RedrawElems();
            Data.RedrawElemsForCopyPreview.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            Data.RedrawElemsForCopyPreview.DrawMode = DgnDrawMode.TempDraw;
            Data.RedrawElemsForCopyPreview.DrawPurpose = DrawPurpose.TransientChanged;
        }

        public void DoCopyPreviewRedraw(List<Element> elements)
        {
            // Expects UpdateRedrawElemsForCopyPreview to have set up the redraw target first.
            elements.ForEach(elem => Data.RedrawElemsForCopyPreview.DoRedraw(elem));
        }

        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            // Every cursor move during dynamics is delegated to the transformations helper along
            // with this tool, which works from the Data captured at locate time.
            CopyAssemblyToolTransformations.TransformAndRedrawDynamicElements(this, ev.Point);
        }

        /// <summary>
        /// Reads the assembly item on the element and looks up its alignment by name only when the
        /// item is valid; otherwise AlignmentFromProperty keeps its previous value, and angle
        /// lookups return zero if it was never set.
        /// </summary>
        private void SetAlignmentFromAssemblyElement(Element assemblyElement)
        {
            AssemblyItemType assemblyItemType = new AssemblyItemType(assemblyElement);
            if (assemblyItemType.IsValid)
            {
                Data.AlignmentFromProperty = AlignmentUtility.FindAlignmentByName(assemblyItemType.Alignment);
            }
        }

        /// <summary>
        /// Locates under the button event's point; returns false with element left null when
        /// nothing is hit or the hit path has no cursor element.
        /// </summary>
        private bool TryLocateAssemblyElement(DgnButtonEvent ev, out Element element)
        {
            element = null;
            
            // locate Assembly element
            HitPath hitPath = DoLocate(ev, true, 0);
            
            if (hitPath == null)
            {
                return false;
            }

            element = hitPath.GetCursorElement();

            if (element == null)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Partitions elements in a single pass: an element with the assembly item type goes to
        /// panels, otherwise one with the post item type goes to posts, and anything else goes to
        /// other. FindIndex stops at the first predicate that returns true and each predicate adds
        /// as a side effect, so an element carrying both item types lands only in the panel list;
        /// predicate order sets priority.
        /// </summary>
        private void SortElementsIntoPanelAndPostLists(List<Element> elements, out List<Element> panelElemsOut, out List<Element> postElemsOut, out List<Element> otherElemsOut)
        {
            List<Element> panelElems = new List<Element>();
            List<Element> postElems = new List<Element>();
            List<Element> otherElems = new List<Element>();

            // this is kind of hacky, but should work quite well
            // taking advantage of the fact that predicates return true or false
            var elemsFoundPred = new List<Predicate<Element>>()
            {
                #region Lambda
                (Element e) => AddIfHasItemType(e, AssemblyItemType.StaticTypeName, panelElems),
                (Element e) => AddIfHasItemType(e, PostItemType.StaticTypeName, postElems),
            #endregion
            };

            foreach (var element in elements)
            {
                if (elemsFoundPred.FindIndex(pred => pred(element)) == -1) // -1 means false for all predicates, i.e. this element isn't a panel or post
                {
                    otherElems.Add(element);
                }
            }

            panelElemsOut = panelElems;
            postElemsOut = postElems;
            otherElemsOut = otherElems;
        }

        /// <summary>
        /// Loads the whole assembly of the picked element. When any elements are found, it records
        /// the alignment, sorted lists, selected element, centers and angles, and then starts
        /// dynamics. When none are found nothing changes, and the next data point locates again.
        /// </summary>
        private void BeginDynamicsFromLocatedElement(Element element, DgnButtonEvent ev)
        {
            //get all the elements must be associated with this asimbly
            Data.DynamicElements = ElementUtility.FindAssemblyElementsForElement(element);

            if (Data.DynamicElements.Count > 0)
            {
                // take the first one, they should all have the same alignment
                SetAlignmentFromAssemblyElement(Data.DynamicElements[0]);
                // The out arguments bind directly to Data's members, which the language allows
                // only for variables such as fields, not properties.
                SortElementsIntoPanelAndPostLists(Data.DynamicElements, out Data.PanelElements, out Data.PostElements, out Data.OtherElements);
                // this is the assembly's group center
                Data.SelectedElementId = element.ElementId;
                Data.SelectedElement = element;
                Data.OriginStartPoint = ElementUtility.FindCenterOfElements(Data.DynamicElements);
                Data.PanelCenterStartPoint = ElementUtility.FindCenterOfElements(Data.PanelElements);
                Data.PostCenterStartPoint = ElementUtility.FindCenterOfElements(Data.PostElements);
                // The preview starts from the center of all assembly elements.
                Data.StartPoint = Data.OriginStartPoint;

                // save the angle to the alignment from the origional assembly elements
                Data.OriginStartPointToAlignmentAngle = GetAngleFromPointToAlignment(Data.OriginStartPoint);
                Data.PanelCenterAngleToAlignment = GetAngleFromPointToAlignment(Data.PanelCenterStartPoint);
                Data.PostCenterAngleToAlignment = GetAngleFromPointToAlignment(Data.PostCenterStartPoint);

                // Starting dynamics makes OnDynamicFrame fire, so all Data above must be set
                // before this call.
                BeginDynamics();

                NotificationManager.OutputPrompt("Select placement data point.");
            }
        }

        private void PlaceTheAssemblyCopy(DgnButtonEvent ev)
        {
            // The whole copy, transform and relabel sequence runs inside a
            // SuspendElementEventHandler scope, which is disposed when the block ends, even on an
            // exception.
            using (new SuspendElementEventHandler())
            {
                Data.SelectedElement = ElementUtility.FindElementById((long)Data.SelectedElementId);

                // copy the old panel
                var copyResult = CopyAssemblyOperation.CopyAssemblyElementsForElement(Data.SelectedElement);

                List<Element> oldPanelElements = new List<Element>();
                List<Element> oldPostElements = new List<Element>();
                List<Element> oldOtherElements = new List<Element>();
                // Despite the old prefix, these lists hold the copied elements from copyResult,
                // sorted the same way as at locate time.
                SortElementsIntoPanelAndPostLists(copyResult.CopiedElements, out oldPanelElements, out oldPostElements, out oldOtherElements);

                // transform it into place
                CopyAssemblyToolTransformations.TransformElements(this, new CopyAssemblyTransformParameters(ev.Point, oldPanelElements, oldPostElements, oldOtherElements));

                // update elements and draw new connector lines
                copyResult.UpdateElementsAndDrawConnectorLines();
                
                // import new AIs or update existing AIs
                PeltelinSigns.ImportAssembly(copyResult.AssemblyItemTypeCopy);
                // The assembly item is imported once above, and each post item is imported
                // separately only when its assembly name differs from the copy's, so posts of the
                // copied assembly are not imported a second time.
                foreach (var copiedPostItem in copyResult.CopiedPostItemTypes)
                {
                    if (copiedPostItem.AssemblyName != copyResult.AssemblyItemTypeCopy.Name)
                    {
                        PeltelinSigns.ImportAssembly(copiedPostItem);
                    }
                }

                // update post labels for each post (the .AssemblyName and .PostName should have been updated in <CopyAssemblyOperation>)
                foreach (var postElement in oldPostElements)
                {
                    // Labels are rebuilt from each copied post's item data after the transform, so
                    // they use the new positions and names.
                    LabelUtility.RecreatePostLabels(new PostItemType(postElement));
                }
            }
        }

        /// <summary>
        /// The first data point, while no dynamic elements exist, locates and starts dynamics;
        /// later data points each place a copy. Exceptions are logged and reported as false.
        /// </summary>
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            try
            {
                if (Data.DynamicElements.Count == 0) // were not dynamicing yet
                {
                    

                    if( ev == null)
                    {
                        return false;
                    }

                    Element element;
                    if (!TryLocateAssemblyElement(ev, out element))
                    {
                        return false;
                    }

                    BeginDynamicsFromLocatedElement(element, ev);
                }
                else
                {
                    PlaceTheAssemblyCopy(ev);
                }

                return true;
            }
            catch(Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                return false;
            }
        }
        /// <summary>
        /// Adds the element to the list only when it carries the named item type from the signs
        /// library, and returns whether it did so the partition predicates can stop at the first
        /// match.
        /// </summary>
        internal static bool AddIfHasItemType(Element element, string itemTypeName, List<Element> listToAddTo) { if (ItemTypeUtility.GetCustomItemFromElement(element, SignsItemTypeLibrary.LibraryName, itemTypeName) != null) { listToAddTo.Add(element); return true; }return false; }}

    /// <summary>
    /// COM locate handler for placing a post-count label: Start clears the label state and enables
    /// AccuSnap, the filter accepts only assembly cells and launches DrawPostCountLabel, and a
    /// failed locate starts locating again.
    /// </summary>
    internal class DrawPostCountLabelLocate : MicroStationDGN.ILocateCommandEvents
    {
        public void Accept(MicroStationDGN.Element e, ref MicroStationDGN.Point3d Point, MicroStationDGN.View View)
        {
            // n/a
        }

        public void LocateFailed()
        {
            // Locating restarts with this same handler, so the prompt repeats until an element is
            // picked.
            SignsApp.microstation.CommandState.StartLocate(this);
        }

        /// <summary>
        /// Non-cell elements leave accepted unchanged; assembly cells have their ID stored and the
        /// label primitive started from inside the filter.
        /// </summary>
        public void LocateFilter(MicroStationDGN.Element element, ref MicroStationDGN.Point3d point, ref bool accepted)
        {
            if (element.IsCellElement())
            {
                if (SignsItemTypeLibrary.IsAssemblyElement(element))
                {
                    GetPostCountStartLabelPrimitive(element, ref point);
                    accepted = true;
                }
                else
                {
                    accepted = false;
                }
            }
        }


        public void LocateReset()
        {
            // n/a
        }

        public void Cleanup()
        {
           
        }

        public void Start()
        {
            MicroStationDGN.LocateCriteria criteria;
            // Fresh locate criteria replace any previous ones before AccuSnap is enabled.
            criteria = SignsApp.microstation.CommandState.CreateLocateCriteria(false);
            SignsApp.microstation.CommandState.SetLocateCriteria(criteria);

            // Clears the shared label fields so a previously picked panel's ID does not carry into
            // this label.
            PeltelinSigns.PanelLabelName = "";
            PeltelinSigns.PanelLabelState = "";
            PeltelinSigns.PanelLabelSize = "";
            PeltelinSigns.PanelLabelId = 0;
            SignsApp.microstation.CommandState.EnableAccuSnap();
            SignsApp.microstation.ShowCommand("Place Label");
            SignsApp.microstation.ShowPrompt("Select Panel");
        }
        public void Dynamics(ref MicroStationDGN.Point3d Point, MicroStationDGN.View View, MicroStationDGN.MsdDrawingMode DrawMode)
        {
            //N/A
        }

        private void GetPostCountStartLabelPrimitive(MicroStationDGN.Element element, ref MicroStationDGN.Point3d point)
        {
            try
            {

                // The ID is passed through the static PanelLabelId because DrawPostCountLabel
                // reads it from there through SourceItemId.
                PeltelinSigns.PanelLabelId = element.ID64;
                SignsApp.microstation.CommandState.StartPrimitive(new DrawPostCountLabel(), false);
            }
            catch (Exception exception)
            {
                Common.LogUtility.LogEx(exception);
            }
        }



    }

    /// <summary>
    /// Primitive command that drags a text node reading "&lt;n&gt; EA" beside the located assembly
    /// and adds it to the model on a data point.
    /// </summary>
    public class DrawPostCountLabel : MicroStationDGN.IPrimitiveCommandEvents
    {
        /// <summary>
        /// Read from shared state at each use, so it reflects whatever PanelLabelId holds at that
        /// moment.
        /// </summary>
        private long SourceItemId => PeltelinSigns.PanelLabelId;
        private MicroStationDGN.Point3d StartPoint { get; set; }
        private int NumberOfPosts { get; set; }
        private int GraphicGroup { get; set; }

        public void Keyin(string Keyin)
        {
        }

        public void DataPoint(ref MicroStationDGN.Point3d point, MicroStationDGN.View view)
        {
            // A data point draws in normal mode, which is the branch that adds the label to the
            // model.
            Draw(point, view, MicroStationDGN.MsdDrawingMode.msdDrawingModeNormal);
        }

        public void Reset()
        {
            // Reset ends label placement by returning to the default command.
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        public void Dynamics(ref MicroStationDGN.Point3d point, MicroStationDGN.View view, MicroStationDGN.MsdDrawingMode drawMode)
        {
            Draw(point, view, drawMode);
        }

        /// <summary>
        /// Builds a new text node at the origin, applies the view rotation, then translates it to
        /// the cursor; rotating first keeps the rotation about the origin instead of the cursor.
        /// Normal mode adds the node to the model. Other modes also draw a jig line from the
        /// assembly centroid.
        /// </summary>
        public void Draw(MicroStationDGN.Point3d point, MicroStationDGN.View view, MicroStationDGN.MsdDrawingMode drawMode)
        {
            var textNode = GetTextNodeElement();

            var t1 = Transforms.ViewRotation(view);
            textNode.Transform(ref t1);

            var t2 = SignsApp.microstation.Transform3dFromPoint3d(point);
            textNode.Transform(ref t2);

            textNode.Redraw(drawMode);

            if (drawMode == MicroStationDGN.MsdDrawingMode.msdDrawingModeNormal)
            {
                SignsApp.microstation.ActiveModelReference.AddElement(textNode);
                // Attaches label item data pointing at the source element ID with the post pay
                // item setting and the value POSTCOUNT, then sets the graphic group and rewrites
                // so the group is stored.
                SignsItemTypeLibrary.AttachLabelItemType((MicroStationDGN.Element)textNode, this.SourceItemId.ToString(), Settings.Default.userLabelPostPayItem.ToString(), "POSTCOUNT");
                textNode.GraphicGroup = GraphicGroup;
                textNode.Rewrite();
            }
            else
            {
                PlacementGuide.GetJigLine(SignsApp.microstation, StartPoint, point).Redraw(drawMode);
            }
        }

        /// <summary>
        /// Counts connectors in the active model whose SourceItemId parses to this label's source
        /// ID; empty IDs are skipped before Convert.ToInt64 runs. For example, three connectors
        /// referring to the panel give 3.
        /// </summary>
        private int GetNumberOfPosts()
        {
            var numberOfPosts = 0;

            foreach (var connector in PeltelinSigns.FindConnectorItemTypeInActiveDgnModel())
            {
                if (!string.IsNullOrEmpty(connector.SourceItemId) && Convert.ToInt64(connector.SourceItemId) == SourceItemId)
                {
                    numberOfPosts++;
                }
            }
            return numberOfPosts;
        }

        private int GetGraphicGroup()
        {
            // Cast to int for the COM text node's GraphicGroup property.
            return (int)ElementUtility.GetGraphicGroupNumber(SourceItemId);
        }


        /// <summary>
        /// This centroid is where the jig line starts during dynamics.
        /// </summary>
        private MicroStationDGN.Point3d GetStartPoint()
        {
            return ElementUtility.GetCentroid(SourceItemId);
        }

        /// <summary>
        /// Post count, graphic group and start point are computed once before dynamics start, so
        /// each dynamic frame reuses them instead of rescanning connectors.
        /// </summary>
        public void Start()
        {
            NumberOfPosts = GetNumberOfPosts();
            GraphicGroup = GetGraphicGroup();
            StartPoint = GetStartPoint();
            SignsApp.microstation.ShowCommand("Place Label");
            SignsApp.microstation.ShowPrompt("Select Point");
            SignsApp.microstation.CommandState.StartDynamics();
        }
        public MicroStationDGN.TextNodeElement GetTextNodeElement()
        {
            // Line spacing is divided by the annotation scale; for example, a spacing setting of 2
            // at scale 4 gives 0.5.
            SignsApp.microstation.ActiveSettings.TextStyle.NodeLineSpacing = Settings.Default.userLabelPostSpacing / PeltelinSigns.GetAnnoScale;
            var textNode = SignsApp.microstation.CreateTextNodeElement1(null, SignsApp.microstation.Point3dZero(), SignsApp.microstation.Matrix3dIdentity());
            textNode.AddTextLine(string.Format("{0} EA", NumberOfPosts));
            // The level comes from the post-count layer setting, and color, weight and style all
            // follow that level.
            textNode.Level = DrawingLevels.LevelFromName(Settings.Default.userLabelPostCountLayer);
            textNode.Color = SignsApp.microstation.ByLevelColor();
            textNode.LineWeight = SignsApp.microstation.ByLevelLineWeight();
            textNode.LineStyle = SignsApp.microstation.ByLevelLineStyle();

            return textNode;
        }
    }
}
