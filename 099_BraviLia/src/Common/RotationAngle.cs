/*
 * Interactive view tool that measures an angle from two clicked points and hands it to a callback.
 * InstallNewInstance stores the callback and installs the tool. The first data point records the
 * start and turns on dynamics, after which each cursor move draws a temporary line and prompts the
 * current angle. The second data point computes the final angle, invokes the callback and exits,
 * while a reset clears the points and exits without calling back.
 */
namespace Common
{
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.GeometryNET;
    using Bentley.MstnPlatformNET;
    using System.Threading;


    public class RotationAngle : DgnElementSetTool
    {
        /// <summary>
        /// Invoked directly with no null check, so InstallNewInstance must be given a non-null
        /// callback.
        /// </summary>
        RotationAngleSelected OnRotationAngleSelected;

        bool StartPointEntered { get; set; }
        DPoint3d StartPoint { get; set; }
        DPoint3d EndPoint { get; set; }

        protected override string GetToolName()
        {
            return "Enter two data points to define rotation angle";
        }

        /// <summary>
        /// No element is changed: originals are never modified, and any modify request returns an
        /// error.
        /// </summary>
        protected override bool IsModifyOriginal()
        {
            return false;
        }

        protected override bool WantDynamics()
        {
            return true;
        }

        protected override void OnPostInstall()
        {
            BeginPickElements();
            // Snapping lets the two clicks land exactly on existing geometry.
            Bentley.DgnPlatformNET.AccuSnap.LocateEnabled = true;
            Bentley.DgnPlatformNET.AccuSnap.SnapEnabled = true;
            base.OnPostInstall();
        }

        public override StatusInt OnElementModify(Element element) { return StatusInt.Error; }

        protected override void OnRestartTool()
        {
            // A restart installs a fresh tool with the same callback, which starts again with no
            // points.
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
                // The angle is the XY-plane direction from start to end, in degrees rounded to
                // three decimals; for example, start (0,0) and end (10,10) give 45.
                double angle = System.Math.Round(new DVector3d(StartPoint, EndPoint).AngleXY.Degrees, 3);
                OnRotationAngleSelected(angle);
                ExitTool();
                return true;
            }

            StartPoint = ev.Point;
            StartPointEntered = true;
            // Dynamics start only after the first point, so OnDynamicFrame has a start to draw
            // from.
            BeginDynamics();
            return true;
        }

        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            if (StartPointEntered)
            {
                DrawDynamicLine(StartPoint, ev.Point);
            }
        }

        protected override void ExitTool() { base.ExitTool(); }

        public static void InstallNewInstance(RotationAngleSelected onRotationAngleSelected)
        {
            RotationAngle textBoxTool = new RotationAngle() { OnRotationAngleSelected = onRotationAngleSelected };
            textBoxTool.InstallTool();
            Thread.Sleep(1000);
        }

        private void InitializeTool()
        {
            StartPoint = new DPoint3d();
            EndPoint = new DPoint3d();
            StartPointEntered = false;
        }

        private void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            RedrawElems redrawElems = new RedrawElems();
            redrawElems.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redrawElems.DrawMode = DgnDrawMode.TempDraw;
            redrawElems.DrawPurpose = DrawPurpose.Dynamics;
            DSegment3d dSegment = new DSegment3d(startPoint, endPoint);
            // The line is built fresh on every frame and only drawn in temporary mode; it is not
            // added to the model here.
            LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, dSegment);

            redrawElems.DoRedraw(lineElement);

            // Uses the same rounding as the final result, so the prompt shows what a second click
            // at this point would report.
            double angle = System.Math.Round(new DVector3d(startPoint, endPoint).AngleXY.Degrees, 3);
            NotificationManager.OutputPrompt(string.Format("Rotation Angle = {0}", angle));
        }
    }
}
