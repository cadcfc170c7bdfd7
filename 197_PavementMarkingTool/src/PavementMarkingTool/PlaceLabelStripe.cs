/*
 * Places a stripe label note from three data points. The first click locates a stripe element that
 * has a pay item item type and looks up its pavement marking. The second click fixes the bend
 * point. The third fixes the end of a landing line kept level with the view. Between clicks
 * OnDynamicFrame previews the same geometry that OnDataButton will place, using the
 * FirstPointEntered and SecondPointEntered flags as a step counter. The last click creates the
 * note, attaches an item type that links it to the stripe's element id, and exits the tool. Reset
 * installs a fresh instance, which clears all point state.
 */
using System;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using PavementMarkingTool.Drawing;

namespace PavementMarkingTool
{
    public partial class PlaceLabelStripe : DgnElementSetTool
    {
        #region Properties

        /// <summary>
        /// Set only in SetupForLocate once the agenda holds an element, and used there only to
        /// choose the prompt text.
        /// </summary>
        private bool UserFinishedSelectingElements { get; set; }
        private Element SelectedElement { get; set; }
        private PavementMarking PavementMarking { get; set; }
        private DPoint3d FirstPoint { get; set; }
        private DPoint3d SecondPoint { get; set; }
        private DPoint3d ThirdPoint { get; set; }
        private bool FirstPointEntered { get; set; }
        private bool SecondPointEntered { get; set; }
        private bool ThirdPointsEntered { get; set; }
        /// <summary>
        /// The view rotation in radians, read once when the tool is constructed; GetThirdPoint uses
        /// it to keep the landing line level with the rotated view.
        /// </summary>
        private double Rotation { get; } = LabelUtility.ActiveViewPortalRotationRadians();

        #endregion

        #region Constructor

        public PlaceLabelStripe() : base(0, 0)
        {
            UserFinishedSelectingElements = false;
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            // Restarting installs a new tool object rather than clearing flags, so a partly
            // entered label is thrown away.
            OnRestartTool();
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
            // The located stripe is never changed by this tool; its output is the new note created
            // in OnDataButton.
            return StatusInt.Error;
        }

        protected override bool WantDynamics()
        {
            return true;
        }

        protected override bool OnModifierKeyTransition(bool wentDown, int key)
        {

            // Only key code 8 is handled, and only after at least one element is on the agenda;
            // the prompts and snapping are then refreshed.
            const int MODIFIER_DATA = 8;

            if (MODIFIER_DATA != key)
            {
                return false;
            }

            if (1 > ElementAgenda.GetCount())
            {
                return false;
            }

            SetupForLocate();
            return true;
        }

        protected override bool WantAdditionalLocate(DgnButtonEvent ev)
        {

            // A null event or a held Control key asks for another locate; any other event ends
            // locating.
            if (null == ev)
            {
                return true;
            }

            if(ev.IsControlKey)
            {
                return true;
            }

            return false;
        }

        protected override void SetupAndPromptForNextAction()
        {
            SetupForLocate();
            return;
        }

        protected override bool SetupForModify(DgnButtonEvent ev, bool isDynamics)
        {
            // Modification goes ahead only when the agenda holds at least one element.
            if (1 > ElementAgenda.GetCount())
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Methods

        //-----------------------------------
        PavementMarking GetPavementMarking(string payItemNumber, string payItemDescription)
        {
            // Any empty string, a missing database or an item not found gives null, so the caller
            // must be ready for a null marking.
            if (string.IsNullOrEmpty(payItemNumber))
            {
                return null;
            }

            if (string.IsNullOrEmpty(payItemDescription))
            {
                return null;
            }

            var db = Common.PayitemDatabase.Instance;
            if (null == db)
            {
                return null;
            }

            var payitem = db.GetPayItem(payItemNumber, payItemDescription);
            if (null == payitem)
            {
                return null;
            }

            return new PavementMarking(payitem);
        }

        /// <summary>
        /// Keeps the landing level with SecondPoint. With no rotation, SecondPoint (10,5,0) and
        /// cursor (14,8,0) give (14,5,0). With a rotation, a horizontal line from SecondPoint to
        /// the cursor's X is turned about Z at SecondPoint, and its end becomes the result. A
        /// negative rotation is turned a further half turn, so -π/2 becomes -3π/2.
        /// </summary>
        DPoint3d GetThirdPoint(DPoint3d point)
        {

            var pt = point;
            pt.Y = SecondPoint.Y;
            if (0 == Rotation)
            {
                return pt;
            }

            var p0 = new Bentley.Interop.MicroStationDGN.Point3d { X = SecondPoint.X, Y = SecondPoint.Y, Z = SecondPoint.Z };
            var p1 = new Bentley.Interop.MicroStationDGN.Point3d { X = point.X, Y = SecondPoint.Y, Z = point.Z };
            // This line only carries the rotated end point; it is not added to the model here.
            var line = Program.microstation.CreateLineElement2(null, ref p0, ref p1);
            if (Rotation < 0)
            {
                line.RotateAboutZ(ref p0, Rotation - Math.PI);
            }
            else
            {
                line.RotateAboutZ(ref p0, Rotation);
            }
            pt.X = line.EndPoint.X;
            pt.Y = line.EndPoint.Y;
            pt.Z = line.EndPoint.Z;
            return pt;
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            if (false == FirstPointEntered)
            {
                // First click. Each failed check returns false with FirstPointEntered still false,
                // so the next click tries to locate again.
                var hitPath = DoLocate(ev, true, 0);
                if (null == hitPath)
                {
                    return false;
                }
                SelectedElement = hitPath.GetCursorElement();
                if (null == SelectedElement)
                {
                    return false;
                }
                if (!PayItemItemTypes.HasPayItemItemType(SelectedElement))
                {
                    return false;
                }
                var payItemNumber = PayItemItemTypes.GetPayItemNumber(SelectedElement);
                var payItemDescription = PayItemItemTypes.GetPayItemDescription(SelectedElement);
                this.PavementMarking = GetPavementMarking(payItemNumber, payItemDescription);
                this.FirstPoint = ev.Point;
                this.FirstPointEntered = true;

                // Dynamics start only after the first point, which is when OnDynamicFrame has
                // something to draw.
                BeginDynamics();
                return true;
            }
            if (false == SecondPointEntered)
            {
                // Second click; the flag moves OnDynamicFrame on to drawing two segments.
                this.SecondPoint = ev.Point;
                this.SecondPointEntered = true;

                return true;
            }


            // The third point goes through the same constraint as the preview, so the placed note
            // matches what was shown.
            ThirdPoint = GetThirdPoint(ev.Point);


            this.ThirdPointsEntered = true;

            var note = LabelUtility.CreateNote(this.FirstPoint, this.SecondPoint, this.ThirdPoint, this.PavementMarking, true);

            // Needs SelectedElement from the first click to record which stripe the note labels.
            AttachItemType(note);

            ExitTool();
            return true;
        }

        protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            // Each rejection sets a reason string that is returned with false.
            cantAcceptReason = string.Empty;
            if (null == hitPath)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }

            var numPaths = hitPath.Count;
            var element = hitPath.GetCursorElement();
            if (null == element)
            {
                cantAcceptReason = "There is no element at cursor.";
                return false;
            }

            // Only elements that carry a pay item item type can be picked, the same rule
            // LocateLabelStripeCOM applies.
            if (!PayItemItemTypes.HasPayItemItemType(element))
            {
                cantAcceptReason = "This is not a stripe element.";
                return false;
            }

            return true;
        }


        protected override bool OnInstall()
        {
            // Elements come from picking under the cursor rather than from a selection set.
            SetElementSource(ElementSource.Pick);
            return true;
        }

        protected override void OnRestartTool()
        {
            InstallNewInstance();
            return;
        }

        /// <summary>
        /// Mirrors the steps of OnDataButton: nothing before the first point, one rubber-band
        /// segment before the second, then the bend and a landing level with the view.
        /// </summary>
        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            if (false == FirstPointEntered)
            {
                return;
            }
            if (false == SecondPointEntered)
            {
                DrawDynamicLine(this.FirstPoint, ev.Point);
                return;
            }

            var point = ev.Point;
            point = GetThirdPoint(ev.Point);

            DrawDynamicLines(FirstPoint, SecondPoint, point);
        }

        /// <summary>
        /// With an empty agenda the cursor snaps through for locating and AccuSnap is off;
        /// otherwise the prompt asks to accept and AccuSnap is on.
        /// </summary>
        protected void SetupForLocate()
        {
            var mainMessageString = string.Empty;
            var snapThrough = true;

            if (1 > ElementAgenda.GetCount())
            {
                mainMessageString = "Select stripe";
                snapThrough = true;
            }
            else
            {
                UserFinishedSelectingElements = true;
                if (UserFinishedSelectingElements)
                {
                    mainMessageString = "Accept stripe";
                    snapThrough = false;
                }
                else
                {
                    mainMessageString = "Select next stripe or accept";
                    snapThrough = true;
                }


            }
            // AccuSnap is always the opposite of snapThrough.
            AccuSnap.SnapEnabled = !snapThrough;
            SetLocateCursor(snapThrough);
            NotificationManager.OutputPrompt(mainMessageString);
        }

        void AttachItemType(NoteCellHeaderElement noteElement)
        {
            // The stripe's element id is stored as a string together with the marking on the
            // note's item type.
            var elementId = SelectedElement.ElementId.ToString();
            var lit = new LabelItemType(noteElement);
            lit.Attach(elementId, this.PavementMarking);
        }

        #endregion

        /// <summary>
        /// Also used by OnRestartTool, so every restart gets an instance with default state.
        /// </summary>
        public static void InstallNewInstance()
        {
            var tool = new PlaceLabelStripe { };
            tool.InstallTool();
        }
    }
}
