/*
 * Progress window that animates a looping bar while work runs elsewhere. The constructor adds the
 * given callback and invokes the handlers at once with a delegate that closes this dialog, handing
 * the caller its way to close it. On first activation a 50 ms timer bound to the form's thread
 * advances the bar by one step per tick. Dispose stops and releases the timer.
 */
namespace BRIVABEX.Dialogs.WorkingDialog
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Runtime.CompilerServices;
	using System.Windows.Forms;
	using System.Timers;
	using BRIVABEX.Helpers;

	// Method to close form delegate definition
	public delegate void	DoCloseEventDelegate();

	/// <summary>
	/// Summary description for WorkingDialog.
	/// </summary>
	public class WorkingDialog : System.Windows.Forms.Form
	{
		#region Data Members

		/// <summary>
		/// Handlers added through the constructor or CallBackEvent; they are invoked once, in the
		/// constructor.
		/// </summary>
		private CallBackEventDelegate callBackHandlers;
		private bool					FormInitialized;
		private System.Timers.Timer		WaitingTimer;
		private System.Windows.Forms.ProgressBar progressBar1;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		#endregion

		#region Events

		public event CallBackEventDelegate CallBackEvent
		{
			// Add and remove lock on the instance, so concurrent subscriptions don't lose
			// handlers.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add{callBackHandlers+=value;}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove{callBackHandlers-=value;}
		}

		#endregion

		#region Constructor(s)

		public WorkingDialog(CallBackEventDelegate callback)
		{
			callBackHandlers += callback;
			// Runs before InitializeComponent, so handlers get the close delegate before the
			// controls exist; a null callback with no prior handlers throws here.
			callBackHandlers(new DoCloseEventDelegate(this.WorkingDialog_DoClose));

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		#endregion

		#region Private/Internal Methods

		private void WorkingDialog_DoClose()
		{
			// Make sure the form disappears
			this.Hide();
			this.Close();
		}

		private void SetProgressBarRange(int min, int max)
		{
			progressBar1.Minimum = min;
			progressBar1.Maximum = max;
			// Resetting Value to Minimum keeps it inside the new range.
			progressBar1.Value = progressBar1.Minimum;
		}

		private void IncrementProgressBar()
		{
			int val = progressBar1.Value;
			val++;
			// In the 0 to 100 range, 100 steps to 101, which exceeds Maximum, so the bar wraps to
			// 0.
			if (val > progressBar1.Maximum)
			{
				val = progressBar1.Minimum;
			}
			progressBar1.Value = val;

			this.Invalidate();
			this.Refresh();
			// Show runs on every tick, so the dialog reappears if hidden while the timer runs.
			this.Show();
		}

		#endregion
		#region Protected Methods
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// The timer exists only after the first activation, so it may be null here.
				if (WaitingTimer != null)
				{
					WaitingTimer.Stop();
					WaitingTimer.Dispose();
				}
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WorkingDialog));
			this.progressBar1 = new System.Windows.Forms.ProgressBar();
			this.SuspendLayout();
			// 
			// progressBar1
			// 
			this.progressBar1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.progressBar1.Location = new System.Drawing.Point(7, 7);
			this.progressBar1.Name = "progressBar1";
			this.progressBar1.Size = new System.Drawing.Size(228, 16);
			this.progressBar1.TabIndex = 0;
			// 
			// WorkingDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(242, 31);
			this.ControlBox = false;
			this.Controls.Add(this.progressBar1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(50, 20);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "WorkingDialog";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Working...";
			this.TopMost = true;
			this.Activated += new System.EventHandler(this.WorkingDialog_Activated);
			this.ResumeLayout(false);

		}
		#endregion

		#region Events

		private void WorkingDialog_Activated(object sender, System.EventArgs e)
		{
			if (FormInitialized == false)
			{
				FormInitialized = true;
				
				SetProgressBarRange(0, 100);

				// At 50 ms per tick, the 101 values from 0 to 100 take about five seconds per
				// sweep.
				WaitingTimer = new System.Timers.Timer(50);
				WaitingTimer.AutoReset = true;
				// Elapsed is raised on the form's thread, which the handler needs because it
				// updates controls.
				WaitingTimer.SynchronizingObject = this;
				WaitingTimer.Elapsed += new ElapsedEventHandler(WaitingTimer_Elapsed);
				WaitingTimer.Start();
			}
		}

		private void WaitingTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			IncrementProgressBar();
		}

		#endregion

	}
}
