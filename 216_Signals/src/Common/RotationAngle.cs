/*
 * Provides an interactive tool that turns two data points into an angle. The first click stores
 * the start point and starts dynamics. After that, each frame draws a temporary line to the cursor
 * and prompts with the current angle. The second click passes the XY angle, in degrees rounded to
 * three places, to the callback and exits the tool, so points (0,0) and (1,1) give 45. Reset
 * clears the points and exits without calling the callback. Elements are never modified.
 */
using System;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace Common
{
    public delegate void RotationAngleSelected(double angle);
    public class RotationAngle : DgnElementSetTool
    {

        /// <summary>
        /// Set only by InstallNewInstance. OnRestartTool passes it to the new instance so a restart
        /// keeps the same receiver.
        /// </summary>
        private RotationAngleSelected OnRotationAngleSelected = null;

        private bool StartPointEntered { get; set; } = false;
        private DPoint3d StartPoint { get; set; }

        private DPoint3d EndPoint { get; set; }


     

        protected override string GetToolName()
        {
            return "Enter two data points to define rotation angle";
        }



        protected override bool IsModifyOriginal()
        {
            return false;
        }

        protected override bool WantDynamics()
        {
            return true;
        }
        /// <summary>
        /// Element picking and AccuSnap locate and snap are turned on, so both points can snap to
        /// geometry.
        /// </summary>
        protected override void OnPostInstall()
        {
            BeginPickElements();

            AccuSnap.LocateEnabled = true;
            AccuSnap.SnapEnabled = true;
            base.OnPostInstall();
        }

        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }

        protected override void OnRestartTool()
        {
            InstallNewInstance(OnRotationAngleSelected);
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            InitializeTool();
            ExitTool();
            return true;

        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            if (StartPointEntered)
            {
                EndPoint = ev.Point;
                double result = Math.Round(new DVector3d(StartPoint, EndPoint).AngleXY.Degrees, 3);
                OnRotationAngleSelected(result);

                ExitTool();
                return true;
            }
            else
            {
                StartPoint = ev.Point;
                StartPointEntered = true;
                BeginDynamics();
                return true;
            }
        }



        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            if (StartPointEntered)
                DrawDynamicLine(StartPoint, ev.Point);
            
        }

      

      

        protected override void ExitTool()
        {
            // call base class to exit tool
            base.ExitTool();
        }


        /// <summary>
        /// After installing the tool, this blocks the calling thread for one second.
        /// </summary>
        public static void InstallNewInstance(RotationAngleSelected onRotationAngleSelected)
        {
            RotationAngle tool = new RotationAngle();
            tool.OnRotationAngleSelected = onRotationAngleSelected;
            tool.InstallTool();
            System.Threading.Thread.Sleep(1000);
        }


        private void InitializeTool()
        {
            StartPoint = new DPoint3d();
            EndPoint = new DPoint3d();
            StartPointEntered = false;
        }


        /// <summary>
        /// Each frame draws a temporary line into the dynamics views of the active viewport and
        /// repeats the angle calculation that OnDataButton uses.
        /// </summary>
        private void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            RedrawElems redrawElements = new RedrawElems();
            redrawElements.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());

            redrawElements.DrawMode = DgnDrawMode.TempDraw;
            redrawElements.DrawPurpose = DrawPurpose.Dynamics;


            DSegment3d segment = new DSegment3d(startPoint, endPoint);

            var lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);

            redrawElements.DoRedraw(lineElement);

            double result = Math.Round(new DVector3d(startPoint, endPoint).AngleXY.Degrees, 3);
            NotificationManager.OutputPrompt($"Rotation Angle = {result}");


        }
    }
}
