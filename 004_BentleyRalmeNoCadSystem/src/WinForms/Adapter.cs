using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using Bentley.ResourceManagement;

namespace Bentley.RalmeNo.CadSystem.WinForms
    {
    /// <summary>
    /// WinForm Adapter class
    /// </summary>
    public class Adapter : UserControl
        {
        /// <summary>
        /// Protected, so only subclasses are created. The host is built from this control in the
        /// base constructor, before any subclass constructor body runs, so subclass setup sees an
        /// existing host form.
        /// </summary>
        protected Adapter ()
            {

            // The host comes from whichever IDialogManager the service manager returns at
            // construction time.
            IDialogManager dialogManager = ServiceManager.Instance.GetService<IDialogManager> ();
            
            if ( dialogManager != null )
                {
                m_host = dialogManager.CreateFormHost (this);
                }

            // Cached once. Every wrapped property, method and event below acts on this form, not
            // on the UserControl itself.
            m_hostForm = m_host != null ? m_host.HostForm : null;
            }

        /// <summary>
        /// Attaches this form as a top level form. In this mode the Adapter form is modeless
        /// but will be fully managed by MicroStation windowing system.
        /// Peer: AttachAsTopLevelForm
        /// </summary>
        /// <param name="lifetime">A Lifetime object, used to control the overall life of this UserControl. </param>
        /// <param name="useCadSystemPosition">if true use the CadSystem position and size, ignore the WinFormDlg definition. 
        /// if false use the WinFormDlg definition only</param>
        public void AttachAsTopLevelForm (IMatchLifetime lifetime, Boolean useCadSystemPosition)
            {
            // Equivalent to the named overload with a null name.
            m_host.AttachAsTopLevelForm (lifetime, useCadSystemPosition, null);
            }


        public void AttachAsTopLevelForm (IMatchLifetime lifetime, Boolean useCadSystemPosition, string name)
            {
            m_host.AttachAsTopLevelForm (lifetime, useCadSystemPosition, name);
            }


        /// <summary>
        /// Detachs this form as a top level form. This method do nothing if it's invoked 
        /// while the form is/was not attached as a top level form.
        /// Peer: DetachTopLevelForm
        /// </summary>
        public void DetachTopLevelForm ()
            {
            m_host.DetachTopLevelForm ();
            }

        #region Wrap Property in Form

        /// <summary>
        /// Host form. Please note do NOT neglect Adapter's onClose and  call X.DialogResult to Cancel close, 
        /// but X.ShowDialog().DialogResult instead..
        /// WPFDockable uses Dockable control, will return null
        /// WinFormDlog uses WinForm! will return a valid Form
        /// WPFDockable will return null.
        /// </summary>
        public Form HostForm
            {
            get
                {
                return m_hostForm;
                }
            }


        /// <summary>
        /// Get or set a value do this defines as a modal dialog. 
        /// Set will take effect only before the WinFormDlog is bring to front.
        /// You can also call this site API Form.ShowDialog() - recommended.
        /// and read this site API dialogResult
        /// </summary>
        public Boolean Modal
            {
            get
                {
                return m_host.Modal;
                }
            set
                {
                // Forwarded to the dialog host rather than the host form.
                m_host.Modal = value;
                }
            }

        /// <summary>
        /// Remove the border. This is a special case for using in FloatingPointDialog
        /// </summary>
        public void RemoveBorder ()
            {
            m_host.RemoveBorder ();
            }

        /// <summary>
        /// Path in Setting Manager to store the size and position when form is closed.
        /// WPFDockable may use this path to restore its floating state.
        /// </summary>
        public string AutoOpenKeyin
            {
            set
                {
                // Write-only; the value is held only by the host.
                m_host.AutoOpenKeyin = value;
                }
            }


        /// <summary>
        /// Store whether the form is open/close periodically, should persist as setting and restored.
        /// </summary>
        public Boolean AutoOpen
            {
            set
                {
                m_host.AutoOpen = value;
                }
            get
                {
                return m_host.AutoOpen;
                }
            }

        /// <summary>
        /// WPFDockable uses this to determine whether OpacityKeyWord is accepted.
        /// </summary>
        public Boolean AllowTransparency
            {
            set
                {
                m_host.AllowTransparency = value;
                }
            get
                {
                return m_host.AllowTransparency;
                }
            }

        /// <summary>
        /// a NativeDgnWindow specific peroperty, not a WinFormDlg property.
        /// </summary>
        public Boolean NETDockable
            {
            set
                {
                // Write-only; the value is held only by the host.
                m_host.NETDockable = value;
                }
            }

        /// <summary>
        /// Activates the form and gives it focus.
        /// </summary>
        public void Activate ()
            {
            m_hostForm.Activate ();
            }

        /// <summary>
        /// Closes the form.
        /// </summary>
        public void Close ()
            {
            // Closing the host form raises its FormClosing and FormClosed events. Handlers
            // attached through this class's events receive them.
            m_hostForm.Close ();
            }

        /// <summary>
        /// Shows the form as a modal dialog box
        /// </summary>
        /// <returns>One of the System.Windows.Forms.DialogResult values.</returns>
        public new DialogResult ShowDialog ()
            {
            return m_hostForm.ShowDialog ();
            }

        /// <summary>
        /// Displays the form to the user.
        /// </summary>
        public new void Show ()
            {
            // This hides Control.Show. A call made through a Control or UserControl reference
            // shows this control, not the host form.
            m_hostForm.Show ();
            }


        /// <summary>
        /// used to indicate whether form was canceled or accepted. 
        /// </summary>
        public DialogResult DialogResult
            {
            get
                {
                return m_hostForm.DialogResult;
                }
            set
                {
                // On a form shown with ShowDialog, setting any value other than None closes that
                // form.
                m_hostForm.DialogResult = value;
                }
            }

        /// <summary>
        /// Indicates the border style for the form.
        /// </summary>
        public FormBorderStyle FormBorderStyle
            {
            get
                {
                return m_hostForm.FormBorderStyle;
                }
            set
                {
                m_hostForm.FormBorderStyle = value;
                }
            }


        /// <summary>
        /// Indicates the opacity of the form.
        /// FloatingPoint can control this property
        /// </summary>
        public double Opacity
            {
            get
                {
                return m_hostForm.Opacity;
                }
            set
                {
                // Windows Forms treats 1.0 as fully opaque.
                m_hostForm.Opacity = value;
                }
            }


        /// <summary>
        /// Indicates the region of this form that appears transparent.
        /// </summary>
        public Color TransparencyKey
            {
            get
                {
                return m_hostForm.TransparencyKey;
                }
            set
                {
                m_hostForm.TransparencyKey = value;
                }
            }


        /// <summary>
        /// Gets or sets the form's Cancel button.
        /// </summary>
        public IButtonControl CancelButton
            {
            get
                {
                return m_hostForm.CancelButton;
                }
            set
                {
                m_hostForm.CancelButton = value;
                }
            }


        /// <summary>
        /// Gets or sets the icon for the form.
        /// </summary>
        public new Icon Icon
            {
            get
                {
                return m_hostForm.Icon;
                }
            set
                {
                m_hostForm.Icon = value;
                }
            }


        /// <summary>
        /// Gets or sets a value indicating whether the form should be displayed as the top-most form of the application
        /// </summary>
        public new Boolean TopMost
            {
            get
                {
                return m_hostForm.TopMost;
                }
            set
                {
                m_hostForm.TopMost = value;
                }
            }


        /// <summary>
        /// Gets or sets the starting position of the form at run time.
        /// </summary>
        public FormStartPosition StartPosition
            {
            get
                {
                return m_hostForm.StartPosition;
                }
            set
                {
                m_hostForm.StartPosition = value;
                }
            }


        /// <summary>
        /// Gets or sets a value indicating whether an icon is displayed in the caption bar of the form.
        /// </summary>
        public Boolean ShowIcon
            {
            get
                {
                return m_hostForm.ShowIcon;
                }
            set
                {
                m_hostForm.ShowIcon = value;
                }
            }

        /// <summary>
        /// Gets or sets a value indicating whether the maximize button is displayed in the caption bar of the form.
        /// </summary>
        public Boolean MaximizeBox
            {
            get
                {
                return m_hostForm.MaximizeBox;
                }
            set
                {
                m_hostForm.MaximizeBox = value;
                }
            }


        /// <summary>
        /// Gets or sets a value indicating whether the form is displayed in the Windows taskbar.
        /// </summary>
        public Boolean ShowInTaskbar
            {
            get
                {
                return m_hostForm.ShowInTaskbar;
                }
            set
                {
                m_hostForm.ShowInTaskbar = value;
                }
            }

        /// <summary>
        /// Gets or sets a value indicating whether form is maximized, minimized, or restored.
        /// </summary>
        public FormWindowState WindowState
            {
            get
                {
                return m_hostForm.WindowState;
                }
            set
                {
                m_hostForm.WindowState = value;
                }
            }

        #endregion

        #region Wrap Method to Event in Form


        /// <summary>
        /// inform host about Text Changed
        /// </summary>
        /// <param name="e"></param>
        protected override void OnTextChanged (EventArgs e)
            {
            // The host title is updated before the base raises TextChanged, so handlers already
            // see the new title on the host form.
            m_hostForm.Text = this.Text;
            base.OnTextChanged (e);
            }


        /// <summary>
        /// the form becomes visible the first time.
        /// </summary>
        public event EventHandler Shown
            {
            add
                {
                // Handlers subscribe on the host form, so the sender they receive is the host
                // form, not this Adapter. Remove must pass the same delegate to detach it from
                // that form.
                m_hostForm.Shown += value;
                }
            remove
                {
                m_hostForm.Shown -= value;
                }
            }


        /// <summary>
        /// Occurs before a Then Windows Form control and its parent form are closed.
        /// </summary>
        public event FormClosingEventHandler FormClosing
            {
            add
                {
                // As with Shown, the subscription lives on the host form and the sender is that
                // form.
                m_hostForm.FormClosing += value;
                }
            remove
                {
                m_hostForm.FormClosing -= value;
                }
            }


        /// <summary>
        /// Occurs after a form is closed.
        /// </summary>
        public event FormClosedEventHandler FormClosed
            {
            add
                {
                m_hostForm.FormClosed += value;
                }
            remove
                {
                m_hostForm.FormClosed -= value;
                }
            }


        /// <summary>
        /// Occurs when the form loses focus.
        /// </summary>
        public event EventHandler Deactivate
            {
            add
                {
                m_hostForm.Deactivate += value;
                }
            remove
                {
                m_hostForm.Deactivate -= value;
                }
            }

        #endregion

        #region location size and events and event fowarders


        /// <summary>
        /// inform host about location change
        /// </summary>
        /// <param name="e"></param>
        protected override void OnLocationChanged (EventArgs e)
            {
            // The base runs first, so Location is current and LocationChanged handlers have run
            // before the host is told. Location changes use the same host notification as size
            // changes.
            base.OnLocationChanged (e);

            m_host.OnSizeChanged ();
            }

        /// <summary>
        /// inform host about size change
        /// </summary>
        /// <param name="e"></param>
        protected override void OnSizeChanged (EventArgs e)
            {
            base.OnSizeChanged (e);

            // Same order as OnLocationChanged: the base handlers run first, then the host is
            // notified.
            m_host.OnSizeChanged ();
            }

        /// <summary>
        /// Gets or sets the maximum size of the host form.
        /// </summary>
        public override Size MaximumSize
            {
            get
                {
                // Reads the host form, so a limit set directly on HostForm is what callers get
                // back, even where base.MaximumSize differs.
                return m_hostForm.MaximumSize;
                }
            set
                {
                // Set on both so that the control and the host form hold the same limit.
                base.MaximumSize = value;
                m_hostForm.MaximumSize = value;
                }
            }

        /// <summary>
        /// Gets or sets the minimum size of the host form.
        /// </summary>
        public override Size MinimumSize
            {
            get
                {
                // Reads the host form, as MaximumSize does.
                return m_hostForm.MinimumSize;
                }
            set
                {
                // Set on both so that the control and the host form hold the same limit.
                base.MinimumSize = value;
                m_hostForm.MinimumSize = value;
                }
            }



        /// <summary>
        /// This class override this function to receive the event.
        /// </summary>
        /// <param name="args"></param>
        protected virtual void OnFormClosed (FormClosedEventArgs args)
            {
            }

        /// <summary>
        /// This class override this function to receive the event.
        /// </summary>
        /// <param name="args"></param>
        protected virtual void OnFormClosing (FormClosingEventArgs args)
            {
            }


        /// <summary>
        /// This class override this function to receive the event.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnClosing (System.ComponentModel.CancelEventArgs e)
            {
            }


        /// <summary>
        /// This class override this function to receive the event.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnClosed (EventArgs e)
            {
            }

        /// <summary>
        /// this inform adapter that form will receive OnFormClosed event as we override the form.
        /// </summary>
        /// <param name="args"></param>
        public void FireOnFormClosed (FormClosedEventArgs args)
            {
            // The public Fire methods let the host form forward its closing events. They only call
            // the protected virtuals, which do nothing unless a subclass overrides them.
            this.OnFormClosed (args);
            }

        /// <summary>
        /// this inform Adapter that form will receive OnFormClosing event as we override the form.
        /// </summary>
        /// <param name="args"></param>
        public void FireOnFormClosing (FormClosingEventArgs args)
            {
            this.OnFormClosing (args);
            }

        /// <summary>
        /// this inform Adapter that form will receive OnClosing event as we override the form.
        /// </summary>
        /// <param name="e"></param>
        public void FireOnClosing (System.ComponentModel.CancelEventArgs e)
            {
            this.OnClosing (e);
            }


        /// <summary>
        ///this inform Adapter that form will receive OnClosed event as we override the form.
        /// </summary>
        /// <param name="e"></param>
        public void FireOnClosed (EventArgs e)
            {
            this.OnClosed (e);
            }

        #endregion

        #region Private
        /// <summary>
        /// Assigned only in the constructor, and only when an IDialogManager is found.
        /// </summary>
        private IDialogHost m_host;
        private Form m_hostForm;

        #endregion


        }

    }
