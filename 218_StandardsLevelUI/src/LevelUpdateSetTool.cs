using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using StandardsLevelUI;

namespace Bentley.MicroStation.Win.StandardsLevelsUI
{
    internal class LevelUpdateSetTool : Bentley.DgnPlatformNET.DgnElementSetTool
    {
        // Called after the tool is installed
        protected override void OnPostInstall()
        {
            levelUpdateForm.Show();
            BeginDynamics();
        }

        // Handle reset button events
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            // The tool exits before its window closes.
            ExitTool(); // Exit the tool
            levelUpdateForm.Close(); // Close the WinForms tool window
            return false;
        }

        // Restart the tool if needed
        protected override void OnRestartTool()
        {
            levelUpdateForm.Close(); // Close this instance's window before the new instance shows its own
            InstallNewInstance();
        }
        // Install a new tool instance
        public static void InstallNewInstance()
        {
            LevelUpdateSetTool tool = new LevelUpdateSetTool();
            tool.InstallTool();
        }

        // modify method for tool
        public override Bentley.DgnPlatformNET.StatusInt OnElementModify(Element element)
        {
            // Returning an error status leaves every element the set tool offers unchanged, so
            // this tool never edits selected elements itself.
            return StatusInt.Error;
        }

        /// <summary>
        /// Each tool instance creates its own form, so a restart through InstallNewInstance shows a
        /// fresh window rather than reusing the closed one.
        /// </summary>
        private LevelUpdateForm levelUpdateForm = new LevelUpdateForm();
    }
}
