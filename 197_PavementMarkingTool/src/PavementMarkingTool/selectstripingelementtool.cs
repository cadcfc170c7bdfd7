using System.Collections.Generic;
using System.Threading;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Interop.MicroStationDGN;
using Common;
using Element = Bentley.DgnPlatformNET.Elements.Element;


namespace PavementMarkingTool
{
    /// <summary>
    ///     Users select an element by a normal data button click.
    /// </summary>
    internal class SelectStripingElementTool : DgnElementSetTool
    {
        /// <summary>
        ///     This link back to the microstation instance is
        ///     used after instance choose to prompt the user
        ///     to complete those actions normally part of the 
        ///     command.
        /// </summary>
        private IPrimitiveCommandEvents PrimitiveCommandEvents { get; set; }
        /// <summary>
        ///     This allows the command to use this modified tool
        ///     instance for the various commands the state
        ///     machine calls.
        /// </summary>
        public string ToolName { get; set; }
        /// <summary>
        ///     Users see a prompt based on data being collected.
        ///     This prompt is set before starting this tool.
        /// </summary>
        public string Prompt { get; set; }
        /// <summary>
        ///     When the cursor is over an element, that element
        ///     is highlighted. If the user presses the data button,
        ///     it is added to the agenda.
        /// </summary>
        public Element SelectedElement { get; set; }
        /// <summary>
        ///     When the cursor is over an element, that element
        ///     is highlighted, it should be stored in 
        ///     attribute TentativeElement, when the user press
        ///     the data button, it should be added to the 
        ///     agenda by attribute SelectedElement.
        /// </summary>
        public Element TentativeElement { get; set; }

        /// <summary>
        ///     Contains the current index of the elements at 
        ///     the current cursor location.
        /// </summary>
        public int SelectedIndex { get; set; } = -1;


        protected override string GetToolName()
        {
            return ToolName;
        }

        /// <summary>
        ///     The only user input is clicking, so don't do 
        ///     anything to the element.
        /// </summary>
        /// <returns></returns>
        protected override bool IsModifyOriginal()
        {
            return false;
        }

        /// <summary>
        ///     The only user input is clicking, so don't do 
        ///     anything to the element.
        /// </summary>
        /// <returns></returns>
        public override bool WantMakeCopy()
        {
            return false;
        }

        protected override bool WantDynamics()
        {
            return false;
        }

        /// <returns>This is the data button, so always accept the point.</returns>
        protected override bool NeedAcceptPoint()
        {
            return true;
        }

        protected override bool NeedPointForSelection()
        {
            return true;
        }

        protected override bool WantAdditionalLocate(DgnButtonEvent ev)
        {
            return true;
        }

        protected override bool AcceptIdentifiesNext()
        {
            return true;
        }

        protected override bool WantAutoLocate()
        {
            return true;
        }

        protected override void OnPostInstall()
        {
            BeginPickElements();
            AccuSnap.LocateEnabled = true;
            AccuSnap.SnapEnabled = true;
            AccuSnap.SetComponentMode(ComponentMode.NormalChild);
            NotificationManager.OutputPrompt(Prompt);
        }

        protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;

            // Clears the previous hover highlight before checking the new hit, so only the current
            // candidate stays lit.
            ElementUtility.ClearHighlightElement(TentativeElement);

            if (null == hitPath)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }

            int pathCount = hitPath.Count;
            TentativeElement = hitPath.GetCursorElement();
            if (null == TentativeElement)
            {
                cantAcceptReason = "There is no element at cursor.";
                return false;
            }

            // Only lines, arcs, complex strings and line strings can bound a separation stripe;
            // anything else is rejected and not highlighted.
            if (TentativeElement.ElementType != MSElementType.Line
                && TentativeElement.ElementType != MSElementType.Arc
                && TentativeElement.ElementType != MSElementType.ComplexString
                && TentativeElement.ElementType != MSElementType.LineString)
            {
                TentativeElement = null;
                cantAcceptReason = "This is not a valid element.";
                return false;
            }

            ElementUtility.HighlightElement(TentativeElement);
            return true;
        }

        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }

        /// <summary>
        /// This creates a new tool, because only one tool can be installed at a time.
        /// </summary>
        protected override void OnRestartTool()
        {
            InstallNewInstance(ToolName, PrimitiveCommandEvents);
        }

        /// <summary>
        /// Get a list of all the elements whose bounding boxes contain the cursor location.
        /// </summary>
        /// <param name="ev"></param>
        /// <returns></returns>
        private List<Element> ElementsByCursor(DgnButtonEvent ev)
        {
            List<Element> elements = new List<Element>();

            // Starts a new locate at the cursor; the later calls with false step to the next
            // element under the same point.
            HitPath hitPath = DoLocate(ev, true, 1);
            if (null == hitPath)
            {
                return elements;
            }

            Element element = hitPath.GetHeadElement();
            if (null == element)
            {
                return elements;
            }

            elements.Add(element);

            // Caps the extra locates at four, so the list holds at most five elements even if the
            // locate keeps returning hits.
            int iterations = 0;
            const int max_iterations = 4;
            do
            {
                hitPath = DoLocate(ev, false, 1);
                if (null != hitPath)
                {
                    element = hitPath.GetHeadElement();
                    if (null != element)
                    {
                        elements.Add(element);
                    }
                }

                ++iterations;
                if (iterations == max_iterations)
                {
                    Program.Log("Error: Potential infinite loop.");
                    break;
                }
            } while (null != hitPath);

            return elements;
        }

        /// <summary>
        /// When the reset button is pressed, highlight the next element the cursor hovers over
        /// This allows the user to select an element that is at the cursor location.
        /// </summary>
        /// <param name="ev"></param>
        /// <returns></returns>
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            // Each reset moves to the next element under the cursor and wraps to the first past
            // the end; for example, with three hits the index goes 0, 1, 2, 0.
            SelectedIndex++;
            ElementUtility.ClearHighlightElement(SelectedElement);
            SelectedElement = null;

            List<Element> elementsByCursor = ElementsByCursor(ev);
            if (0 == elementsByCursor.Count)
            {
                // Nothing under the cursor resets the cycle, so the next hit starts at the first
                // element.
                SelectedIndex = -1;
                return true;
            }

            if (SelectedIndex > (elementsByCursor.Count - 1))
            {
                SelectedIndex = 0;
            }

            SelectedElement = elementsByCursor[SelectedIndex];
            ElementUtility.HighlightElement(SelectedElement);

            return true;
        }

        public static void InstallNewInstance(
            string toolName,
            IPrimitiveCommandEvents primitiveCommandEvents)
        {
            
            // The shared first-line slot decides the prompt; it is cleared elsewhere before a new
            // pair is picked.
            string prompt = (Program.fdotpmt.separation_firstline == null) ? "Select first element" : "Select second element";

            SelectStripingElementTool tool = new SelectStripingElementTool();
            tool.PrimitiveCommandEvents = primitiveCommandEvents;
            tool.ToolName = toolName;
            tool.Prompt = prompt;
            tool.InstallTool();
            
            // The calling thread is blocked for half a second after the new tool is installed.
            System.Threading.Thread.Sleep(500);
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            // An element picked by cycling with reset takes priority over a fresh locate at the
            // click.
            if (SelectedElement == null)
            {
                HitPath hitPath = DoLocate(ev, true, 1);
                if (hitPath == null)
                {
                    ElementUtility.RemoveAllHighlightsFromDrawing();
                    return false;
                }

                SelectedElement = hitPath.GetHeadElement();
            }

            if (SelectedElement == null)
            {
                return false;
            }
                
            // The first pick fills the first slot and the next pick fills the second; once both
            // are set, later clicks change neither.
            if (Program.fdotpmt.separation_firstline == null)
            {
                Program.fdotpmt.separation_firstline = Common.ElementUtility.GetElement(SelectedElement);
                Program.fdotpmt.separation_firstline.IsHighlighted = true;

                if (Program.fdotpmt.separation_firstline.IsLineElement())
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.line;
                }
                else if (Program.fdotpmt.separation_firstline.IsArcElement())
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.arc;
                }
                else if (Program.fdotpmt.separation_firstline.Type == MsdElementType.msdElementTypeComplexString)
                {
                    Program.fdotpmt.firstelementtype = mainuserform.ElementType.linecomplex;
                }


            }
            else if (Program.fdotpmt.separation_secondline == null)
            {
                Program.fdotpmt.separation_secondline = Common.ElementUtility.GetElement(SelectedElement);
                Program.fdotpmt.separation_secondline.IsHighlighted = true;

                if (Program.fdotpmt.separation_secondline.IsLineElement())
                {
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.line;
                }
                else if (Program.fdotpmt.separation_secondline.IsArcElement())
                {
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.arc;
                }
                else if (Program.fdotpmt.separation_secondline.Type == MsdElementType.msdElementTypeComplexString)
                {  
                    Program.fdotpmt.secondelementtype = mainuserform.ElementType.linecomplex;
                }
            }

            // Until both elements are chosen, a new instance is installed to take the second pick
            // with the updated prompt.
            if (Program.fdotpmt.separation_secondline == null)
            {
                // Start fresh
                InstallNewInstance(ToolName, PrimitiveCommandEvents);
            }
            else
            {
                // Get ready for SeparationPlacement Primitive
                ElementUtility.RemoveAllHighlightsFromDrawing();
                // Both elements are held, so highlights are cleared and the caller's primitive
                // takes over placement.
                Program.microstation.CommandState.StartPrimitive(PrimitiveCommandEvents, false);
            }
            
            return true;
        }
    }
}
