/*
 * Element-set tool that shows a topmost options form on install and begins dynamics. Reset exits
 * the tool, closes the form and empties the selection set. Restart closes the form and installs a
 * fresh tool instance. Element modification returns an error status for every element.
 */
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using ResetTextAngle;

namespace ResetTextAngle
{
    internal class ResetTextAngleTool: DgnElementSetTool
    {
        /// <summary>
        /// Each tool instance creates its own form, so a restart pairs the new tool with a new
        /// form.
        /// </summary>
        private ResetTextAngleForm form = new ResetTextAngleForm();

        /// <summary>
        /// These are static, so their values carry over to each new instance that
        /// InstallNewInstance creates.
        /// </summary>
        public static double degreesToRotate { get; set; }
        public static bool viewAngle { get; set; }


        protected override void OnPostInstall()
        {
            form.TopMost = true;
            form.Show();
            BeginDynamics();
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            ExitTool();
            form.Close();

            SelectionSetManager.EmptyAll();

            return false;
        }

        protected override void OnRestartTool()
        {
            form.Close();
            InstallNewInstance();
        }

        protected override void OnCleanup()
        {
            // The options window closes whenever the tool is uninstalled, also when another tool
            // starts.
            form.Close();
        }

        public static void InstallNewInstance()
        {
            ResetTextAngleTool testingTool = new ResetTextAngleTool();
            testingTool.InstallTool();
        }


        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }
    }

}
