using System;

namespace BRIVABEX.Dialogs.ProcessingDialog
{
	public partial class ProcessingDialog : System.Windows.Forms.Form
	{
		#region Private callback data

		private CallBackEventDelegate	m_callback  = null;
		private ClosedEventDelegate		m_closed    = null;
		private CloseRequestEventDelegate	m_closereq  = null;
		private bool					m_allowExit = false;
		#endregion
		#region Callback event definitions

		public event CallBackEventDelegate CallBackEvent
		{
			add	{ this.m_callback = (CallBackEventDelegate)System.Delegate.Combine(this.m_callback, value);}
			remove { this.m_callback = (CallBackEventDelegate)System.Delegate.Remove(this.m_callback, value);}
		}
		public event ClosedEventDelegate ClosedEvent
		{
			add	{ this.m_closed = (ClosedEventDelegate)System.Delegate.Combine(this.m_closed, value);}
			remove { this.m_closed = (ClosedEventDelegate)System.Delegate.Remove(this.m_closed, value);}
		}
		public event CloseRequestEventDelegate CloseRequestEvent
		{
			add	{ this.m_closereq = (CloseRequestEventDelegate)System.Delegate.Combine(this.m_closereq, value);}
			remove { this.m_closereq = (CloseRequestEventDelegate)System.Delegate.Remove(this.m_closereq, value);}
		}
		#endregion
		#region Constructor

		/// <summary>
		/// Initializes a new instance of ProcessingDialog class.
		/// </summary>
		/// <param name="callback">The callback to fire events on.</param>
		public ProcessingDialog (CallBackEventDelegate callback) : base()
		{
			CallBackEvent += callback;
		
			// Runs before InitializeComponent, so the handlers passed here touch controls that do
			// not exist yet; the callback must only store them, and it must be non-null because
			// m_callback is invoked directly.
			m_callback ( new DoModalEventDelegate 		(this.ProcessingDialog_DoModal), 
						 new PrependTextEventDelegate 	(this.ProcessingDialog_PrependText), 
						 new SetTopMostEventDelegate 	(this.ProcessingDialog_SetTopMost),
						 new DoCloseEventDelegate		(this.ProcessingDialog_DoClose) );

			try {
				//
				// Required for Windows Form Designer support
				//
				InitializeComponent();
			} catch (Exception e)	{
				System.Windows.Forms.MessageBox.Show(e.Message);
				throw e;
			}
		}
		#endregion
		#region  Dispose of resources

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}
		#endregion
		#region BRIVABEX.Dialogs.ProcessingDialog implementation

		private void ProcessingDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// The window stays open until DoClose or the DoModal handler sets m_allowExit; a user
			// close is turned into a close request to the caller.
			if (m_allowExit != true)
			{
				e.Cancel = true;

				if (m_closereq != null)
				{
					m_closereq();
				}
			}
		}
		/// <summary>
		/// Shows this window as a modal dialog, which means that you can not
		/// set focus to another windows until this window is closed .
		/// </summary>
		public void DoModal()
		{
			// ShowDialog fails on a form that is already visible, and PrependText may have shown
			// it.
			this.Hide();

			this.textBox1.Focus();
			this.textBox1.SelectionStart = 0;
			this.textBox1.SelectionLength = 0;

			// ShowDialog blocks until the form closes, so exit is allowed and the buttons are set first.
			this.m_allowExit = true;
			this.btnCancel.Enabled	= false;
			this.btnFinished.Enabled = true;

			this.ShowDialog();
		}
		/// <summary>
		/// Adds the specified text to the top of the dialog's text area. If the dialog is not open
		/// it will be shown. 
		/// </summary>
		/// <param name="text">The text to be added to the top of the dialog.</param>
		public void PrependText (string text)
		{
			// Newest first: each message is followed by CRLF and goes above the older text.
			this.textBox1.Text = text + "\r\n" + this.textBox1.Text;
			this.Invalidate(); 
			this.Refresh();
			this.Show();
		}
		/// <summary>
		/// Sets the topmost windows state for this dialog
		/// </summary>
		/// <param name="topmost">send true to set this window to the topmost state, false to remove the topmost state</param>
		public void SetTopMost (bool topmost)
		{
			this.TopMost = topmost;
		}
		#endregion
		#region CallBackEvent support fuctions

		private void ProcessingDialog_DoModal()
		{
			this.textBox1.Focus();
			this.textBox1.SelectionStart = 0;
			this.textBox1.SelectionLength = 0;
			// From here the user may close the window, and the Finished button is enabled for
			// that.
			this.m_allowExit = true;

			this.btnCancel.Enabled	 = false;
			this.btnFinished.Enabled = true;
		}
		private void ProcessingDialog_PrependText (string text)
		{
			this.PrependText(text);
		}
		private void ProcessingDialog_SetTopMost (bool topmost)
		{
			this.SetTopMost(topmost);
		}
		private void ProcessingDialog_DoClose ()
		{
			// Must be set before Close, or ProcessingDialog_Closing cancels it.
			this.m_allowExit = true;

			this.Close();
		}


		#endregion

		private void ProcessingDialog_Closed(object sender, System.EventArgs e)
		{
			if (this.m_closed != null)
			{
				this.m_closed();
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Cancel does not close the window; it only asks the caller to.
			if (this.m_closereq != null)
			{
				this.m_closereq();
			}
		}

		private void btnFinished_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
