namespace Bentley.RalmeNo.CadSystem.WinForms
{
    /// <summary>
    /// Abstraction of dialog management within the platform, allowing supplying a IDialogHost for Plugins.
    /// </summary>
    public interface IDialogManager
    {
        /// <summary>
        /// Returns a new IDialogHost to the caller.
        /// </summary>
        IDialogHost CreateFormHost(Adapter adapter);

        /// <summary>
        /// Displays the OpenFile Dialog and returns the selected file or currentValue if no file was selected.
        /// </summary>
        string OpenFile( string currentValue, string dialogTitle, string filterInfoString );
    }
}
