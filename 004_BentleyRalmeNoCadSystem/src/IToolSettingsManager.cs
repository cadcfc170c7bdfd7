using System.Windows.Forms;

using Bentley.ResourceManagement;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Manages tool settings functionality.
    /// </summary>
    public interface IToolSettingsManager
    {
        /// <summary>
        /// Attaches The Provided control to the tool settings area of the tool settings window.
        /// </summary>
        /// <param name="title">Title that should be used for tabs, etc., if necessary.</param>
        /// <param name="control"><see cref="Control"/> to attach.</param>
        void AttachControl(string title, Control control, IMatchLifetime addin);

        /// <summary>
        /// <para>Sets the title text for the currently attached control (if any) otherwise does nothing.</para>
        /// </summary>
        /// <param name="title">Title to attempt to set.</param>
        void TitleText(string title);

        /// <summary>
        /// <para>Re-Attaches default control, if there is no default control installed removes control.</para>
        /// </summary>
        void Detach();

        /// <summary>
        /// <para>Gets whatever text is currently being displayed in the tool settings status bar, or string.Empty, this can be used to save the current state for called tools.</para>
        /// </summary>
        /// <returns>Current text displayed in tool settings or String.Empty.</returns>
        string GetCurrentStatusText();
    }
}
