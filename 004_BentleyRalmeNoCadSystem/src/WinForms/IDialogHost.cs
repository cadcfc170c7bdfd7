using System.Windows.Forms;

using Bentley.ResourceManagement;

namespace Bentley.RalmeNo.CadSystem.WinForms
{
    /// <summary>
    /// DialogHost interface
    /// </summary>
    public interface IDialogHost
    {
        /// <summary>
        /// Does the host dialog should be modal?
        /// </summary>
        bool Modal { get; set; }

        /// <summary>
        /// Set this property to open at start of file edit...
        /// </summary>
        string AutoOpenKeyin { set; }

        /// <summary>
        /// Get or set the value of the dialog to be openned at the start of teh session.
        /// </summary>
        bool AutoOpen { get; set; }

        /// <summary>
        /// Return whether this dialog fram if this dialog can be a .Net Dockenble
        /// </summary>
        bool NETDockable { set; }

        /// <summary>
        /// The should the form Host use transparency when drawing?
        /// </summary>
        bool AllowTransparency { get; set; }

        /// <summary>
        /// The real form being Host.
        /// </summary>
        Form HostForm { get; }

        /// <summary>
        /// Applies to forms attached with AttachAsTopLevelForm and useSystemPosition false. Calling
        /// it after the main frame changes lets the form's position follow the main frame. With
        /// useSystemPosition true, position and size are the caller's responsibility and are not
        /// altered on view changes, so this call is not needed for them.
        /// </summary>
        void OnSizeChanged();

        /// <summary>
        /// Attaches the given <see cref="Form"/> as a child window of the window containing
        /// the status bar.
        /// </summary>
        /// <param name="form"><see cref="Form"/> to attach to window.</param>
        /// <param name="useSystemPosition">Works in conjunction with specifying a name.  If this is True and the name
        /// is specified then the form is re-parented to the view control.  If this is False and a name is specified then
        /// the form is re-parented to the application main frame.  When this is true the position/size of the form will be
        /// up to the caller and will not be altered based on view changes, when this is False you can call the OnSizeChanged
        /// function to indicate that the positon should be updated to follow the main application main frame.</param>
        /// <param name="name">Optional user name for top level window, for use when saving window positions
        /// private profile string which is managed by user
        /// application with provided CThreadsafeProfileStrings class</param>
        void AttachAsTopLevelForm(IMatchLifetime form, bool useSystemPosition, string name = null);

        /// <summary>
        /// Turns off the border of the underlying System.Windows.Forms.Form
        /// </summary>
        void RemoveBorder();

        /// <summary>
        /// <para>Detaches a mdi window that was previously attached using the AttachAsTopLevelForm method.</para>
        /// </summary>
        void DetachTopLevelForm();
    }
}
