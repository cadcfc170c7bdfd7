/*
 * Provides a small always-on-top form with a looping progress bar that runs until the caller
 * closes it. The constructor hands the given callback a delegate that hides and closes the form,
 * which gives the caller the means to end it. On the first activation, a 50 ms timer starts
 * stepping the bar from 0 to 100 and back to 0.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BRIVABEX.Dialogs.WorkingDialog
{
	#region Delegates
	public delegate void CallBackEventDelegate(DoCloseEventDelegate close_event);
	public delegate void DoCloseEventDelegate();

	#endregion

	public class WorkingDialog : System.Windows.Forms.Form
	{
		#region Events
		private CallBackEventDelegate	callBackEventHandler;
		public event CallBackEventDelegate CallBackEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { callBackEventHandler += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { callBackEventHandler -= value; }
		}
		#endregion

		#region Private data members
		private bool	FormInitialized;
		private System.Timers.Timer WaitingTimer;
		#endregion

		#region Windows Form Designer generated code
		private System.Windows.Forms.ProgressBar progressBar1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		#region constructor
		public WorkingDialog(CallBackEventDelegate callback)
		{
			//
			// Required for Windows Form Designer support
			//
			this.callBackEventHandler	+= callback;
			// The callback runs here inside the constructor, before InitializeComponent creates
			// the progress bar.
			this.callBackEventHandler(new DoCloseEventDelegate(this.WorkingDialog_DoClose));
			InitializeComponent();
		}

		private void WorkingDialog_DoClose()
		{
			this.Hide();
			Close();
		}

		private void SetProgressBarRange(int min, int max)
		{
			progressBar1.Minimum	= min;
			progressBar1.Maximum	= max;
			progressBar1.Value		= progressBar1.Minimum;
		}

		private void IncrementProgressBar()
		{
			int value = progressBar1.Value;
			value++;
			// Wraps to Minimum after Maximum; with a range of 0..100, one cycle takes 101 ticks,
			// about 5 s at 50 ms.
			if ( value > progressBar1.Maximum)
				value = progressBar1.Minimum ;
			progressBar1.Value	= value;
			this.Invalidate();
			this.Refresh();
			this.Show();
		}

		#endregion 
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Stops the timer before disposing it, so no tick runs against a disposed form.
			if( disposing && WaitingTimer != null )
			{
				WaitingTimer.Stop();
				WaitingTimer.Dispose();
			}
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region method InitializeComponent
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
			this.progressBar1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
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
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																																this.progressBar1});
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
		#endregion

		private void WorkingDialog_Activated(object sender, System.EventArgs e)
		{
			// The flag keeps later activations from creating and starting another timer.
			if ( !FormInitialized )
			{
				FormInitialized	= true;
				SetProgressBarRange(0, 100);

				WaitingTimer					= new System.Timers.Timer(50);
				WaitingTimer.AutoReset			= true;
				// SynchronizingObject raises Elapsed on the form's UI thread, which the
				// progress-bar updates need.
				WaitingTimer.SynchronizingObject	= this;
				WaitingTimer.Elapsed			+= new System.Timers.ElapsedEventHandler(WaitingTimer_Elapsed);
				WaitingTimer.Start();
			}
		}

		private void WaitingTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			this.IncrementProgressBar();
		}

	}
}
