/*
 * Provides a one-line text window for typing commands to the host application. LoadKeyin must run
 * first: it shows and hides the form off-screen so the window gets a handle and its Load handler
 * registers it and reads the command prefix. StartKeyinCommand then centres the dialog, pre-fills
 * a backslash and focuses the text box. The KeyPress handler turns Enter, or Space on backslash
 * text, into a shortcut lookup, the default command or a keyin. Closing through Esc or the close
 * box is cancelled and becomes a hide plus "StartDefaultCommand", unless the application is
 * exiting.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using APP.Bradelio;
using BRIVABEX;

namespace APP.Bradelio.Keyin
{
	internal class KeyinDialog : System.Windows.Forms.Form
	{
		internal Application App;
		internal int KeyinMode = 0;
		internal string CommandPrefix = "";
		private System.Windows.Forms.TextBox textBox1;
		private System.ComponentModel.Container components = null;

		internal KeyinDialog(Application app)
		{
			this.App = app;
			 this.InitializeComponent();
		}
		 
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(KeyinDialog));
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// textBox1
			// 
			this.textBox1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.textBox1.Location = new System.Drawing.Point(4, 5);
			this.textBox1.Name = "textBox1";
			this.textBox1.Size = new System.Drawing.Size(220, 20);
			this.textBox1.TabIndex = 0;
			this.textBox1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox1_KeyPress);
			// 
			// KeyinDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(228, 28);
			this.Controls.Add(this.textBox1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MaximumSize = new System.Drawing.Size(600, 65);
			this.MinimizeBox = false;
			this.Name = "KeyinDialog";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Bradelio UI Keyin";
			this.Load += new System.EventHandler(this.KeyinDialog_Load);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.KeyinDialog_Closing);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		 
		private void KeyinDialog_Load(object sender, System.EventArgs e)
		{
			this.App.SendMessage("SetAppWindowChild:" + this.Handle);
		
			this.CommandPrefix = this.App.ExpandConfigValue("MS_DWG_COMMANDPREFIX");
			char[] t = new char[1];
			t[0] = '"'; 
			// Double quotes are trimmed from both ends, so "abc" with quotes becomes abc.
			this.CommandPrefix = this.CommandPrefix.Trim(t);
		}

		internal void LoadKeyin()
		{
			App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n"); 
			App.AppendToStartupLog("-- Keyin Window\r\n");
			App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n"); 
			
		
			// Create the window so it can get a handle. Show/Hide.
			try
			{
				// Showing the form off-screen keeps it from flashing while it is created. It is
				// then left hidden at (0,0).
				System.Drawing.Point p = new System.Drawing.Point(-1000, -1000);
				this.Location = p;		
				this.Show();
				this.Hide();
				p = new System.Drawing.Point(0, 0);
				this.Location = p;		
			}
			catch
			{
			}
		
			this.App.AppendToStartupLog("      Location: " );
			this.App.AppendToStartupLog(this.Location.ToString()  + ", ");
			this.App.AppendToStartupLog(this.Size.ToString() + "\r\n");
		
			this.App.AppendToStartupLog("      MS_DWG_COMMANDPREFIX: " +  this.CommandPrefix + "\r\n\r\n");
		}

		protected override bool ProcessCmdKey(ref Message m, Keys keyData)
		{
			// Esc key closes the dialog.
			if (keyData == Keys.Escape)
			{
				// Close goes through KeyinDialog_Closing, which hides the dialog instead unless
				// the application is exiting.
				this.Close();
				return true;
			}
			return base.ProcessCmdKey(ref m, keyData);
		}

		public void DoRefresh()
		{
			string title = "Keyin ";
			this.Text = title;
		}

		public string StartKeyinCommand(string appwindow_rect)
		{
			if (this.App.UseAutohide == true)
				this.App.HideAllCommandWindows();
		
			// rect  left, top, right, bottom,
			string[] values = appwindow_rect.Split(',');
			int x = 0, y = 0, right = 0, bottom = 0;
			Int32.TryParse(values[0], out x);
			Int32.TryParse(values[1], out y);
			Int32.TryParse(values[2], out right);
			Int32.TryParse(values[3], out bottom);

			// Place in center.
			int cx = right / 2 - this.Width / 2;
			int cy = bottom / 2 - this.Height;
			this.Location = new Point(cx, cy);

			// The text starts with a backslash so shortcut entry is the default, and the caret is
			// placed after it.
			string text = "\\";
		
			// Display and set keyin member.
			this.Show();
			this.Focus();
			this.textBox1.Text = text;
			this.textBox1.Focus();
			this.textBox1.SelectionStart = this.textBox1.Text.Length;
			this.textBox1.SelectionLength = 0;
			
			// Fix title after focus
			this.DoRefresh(); 
		
			
			return "";
		}

		private void textBox1_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			string cmd = this.textBox1.Text.Trim();
			int charCode = (int)e.KeyChar;

			// Esc (27) will close keyin and start the default command
			// just like clicking in the app.
			// Space (32) processes shortcut keyins.

			if ((charCode == 32) && (cmd.StartsWith("\\")))
			{
				charCode = 13;
			}

			if (charCode == 27)
			{
				e.Handled = true;
				this.Close();
				return;
			}
		
			// CR  key will process cmd.
			if (charCode == 13)
			{
				e.Handled = true;
				// Empty text or a lone backslash hides the dialog and starts the default command.
				if ((cmd == "") || (cmd == "\\"))
				{
					this.Hide();
					App.PostMessage("StartDefaultCommand");
					return;
				}

				if ((cmd.Length > 0) && (cmd[0] == '\\'))
				{
					// For example, "\m" looks up the shortcut "m". An empty result falls back to
					// the default command.
					string shortcut = cmd.Substring(1);
					cmd = App.Toolbars.GetKeyinFromShortcut(shortcut);
					if (cmd != "")
					{
						this.Hide();
                        App.SendAppKeyin(cmd);
						return;
					}
					else
					{
						this.Hide();
						App.PostMessage("StartDefaultCommand");
						return;
					}
				}

				// Unlike shortcuts, plain commands are sent without hiding the dialog.
				if (App.IsMicroStation)
				{
					// Wrap toolsettings so they open non-modally.
					cmd = "DMSG CLOSEDIALOG -79;" + cmd + ";DIALOG TOOLSETTINGS";
				}
				App.SendAppKeyin(cmd);
			}
		}

		private void KeyinDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// While the application is exiting, the close is allowed to proceed.
			if (App.ExitingApplication)
				return;

			this.Hide();
			App.PostMessage("StartDefaultCommand");
			// Cancelling the close keeps this form alive so it can be shown again.
			e.Cancel = true;
		}
	}
}
