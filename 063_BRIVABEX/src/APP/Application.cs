/*
 * Builds the "Adhocs" table into AdhocsDataSet, finds the folder holding the assembly, loads
 * settings, and then reads the first startup argument as the host's window handle. When that
 * handle parses to a nonzero value, it creates messaging, starts the startup form's abort timer
 * and shows the main form. Each form shown later reports its handle to the host with a
 * "SetAppWindowOwned:" message. SendMessage and PostMessage do nothing until Messages exists, so
 * work done before a valid handle runs without the host. Message boxes are placed over the visible
 * child form, or else over the main form, and fall back to the standard MessageBox if anything
 * fails.
 */
using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Drawing;

using BRIVABEX.Dialogs.MessageBoxEx;
using BRIVABEX.Dialogs.WorkingDialog;
using BRIVABEX.Helpers;

using APP.Adhocs.Forms;
using APP.Adhocs.Methods;

namespace APP
{
	/// <summary>
	/// The central object passed as "this" to DataSetMethods, ApplicationSettings,
	/// ApplicationMessages, MainForm and each message box; these reach each other through its
	/// internal fields.
	/// </summary>
	public class Application
	{
		// Layout
		internal ApplicationStartupForm	StartupForm;
		internal string[]				StartupArgs;
		internal ApplicationMessages	Messages;
		internal ApplicationSettings	Settings;
		internal MainForm				MainForm;
		/// <summary>
		/// Holds at most one child form: ShowChildForm replaces it, ChildFormClosed clears it, and
		/// the focus and message-box placement code read it.
		/// </summary>
		internal Form					ChildForm;
		/// <summary>
		/// Set only while ShowMessageBox is running, so the activation handlers can bring an open
		/// box back to the front.
		/// </summary>
		internal MessageBoxEx			MessageBoxEx;
		internal WorkingDialogThreadWrapper WorkingDialog;

		// Methods
		internal DataSetMethods			DataSetMethods;

		// DataSets
		internal DataSet				AdhocsDataSet;

		// Members
		internal string AssemblyFolderPath = "";

		public Application(ApplicationStartupForm startup_form)
		{
			// Construct other objects
			AdhocsDataSet		= new DataSet("Adhocsdata");
			// BuildAdhocsTable adds its table to App.AdhocsDataSet, so the data set must be
			// created before this call.
			DataSetMethods		= new DataSetMethods(this);

			// These methods also call 'AdhocsDataset.Tables.Add()'
			DataSetMethods.BuildAdhocsTable();

			// Assign references
			StartupForm			= startup_form;
			StartupArgs			= startup_form.Arguments;

			// Find out what directory the assembly is contained within
			try
			{
				AssemblyHelper		ah = new AssemblyHelper();
				string				assembly_location = ah.GetAssembly().Location;
				FileInfo			fi = new FileInfo(assembly_location);

				// Save this for future reference
				AssemblyFolderPath = fi.DirectoryName;
		
				// Construct other objects that need assembly info
				Settings			= new ApplicationSettings(this);

				// Load our settings document
				Settings.LoadSettingsDocument();
			}
			catch
			{
				// Any failure while locating the assembly or loading settings ends the constructor
				// here, with no messaging and no main form.
				return;
			}

			#region Start Main Form for Standalone Version
			// The first argument is read as a decimal window handle. A missing, non-numeric or
			// zero value leaves good_ash false; for example, arguments {"132456"} give ash 132456
			// and good_ash true.
			IntPtr	ash = (IntPtr)0;
			bool	good_ash = false;
			try
			{
				if ( this.StartupArgs.Length >= 1 )
					ash			= (IntPtr)long.Parse(this.StartupArgs[0]);

				if ( ash != (IntPtr)0 )
					good_ash	= true;
			}
			catch
			{
			}

			if ( good_ash )
			{
				try
				{
					// Messages is created only here, so before this point SendMessage returns ""
					// and PostMessage does nothing.
					Messages				= new ApplicationMessages(this, ash);

					// We need to start a timer to abort us if we don't hear this message again
					StartupForm.StartAbortTimer(ash);
				}
				catch
				{
					return;
				}

				// Load our main form
				this.LoadMainForm();
			}
			#endregion
		}

		#region Main Form Loading / Closing
		/// <summary>
		/// The null check makes a repeat call do nothing while a main form exists.
		/// </summary>
		internal void LoadMainForm()
		{
			if ( MainForm == null )
			{
				try
				{
					MainForm = new MainForm(this);

					MainForm.StartPosition = FormStartPosition.Manual;
					// Move off-screen before showing
					MainForm.SetDesktopLocation(-1000, -1000);
					// The form is shown off-screen first, so the host is told its handle before it
					// appears at (160, 100).
					MainForm.Show();
					// We need to tell the host what the MainForm handle is so that the
					// UpdateAppWindow method can return the correct value
					this.SendMessage("SetAppWindowOwned:" + MainForm.Handle.ToString());
					// Move on-screen
					MainForm.SetDesktopLocation(160, 100);
				}
				catch (Exception ex)
				{
					string message = "Exception occurred trying to load main form:\n\n";
					message += ex.Message;

					MessageBox.Show(message);
				}
			}
		}
		#endregion
		#region Program control
		internal void ExitApplication()
		{
			this.StartupForm.Close();
		}
		#endregion

		#region ChildForm Loading / Closing

		/// <summary>
		/// Centers the child form horizontally over MainForm, 55 pixels below its top. For example,
		/// MainForm at (160,100) and 600 wide with a child 400 wide gives (260,155).
		/// </summary>
		internal void ShowChildForm(object form_object)
		{
			ChildForm						= form_object as Form;
			SendMessage("SetAppWindowOwned:" + ChildForm.Handle.ToString());
			Point		main_form_location	= this.MainForm.Location;
			main_form_location.X			+= (MainForm.Width / 2) - (ChildForm.Width / 2);
			main_form_location.Y			+= 55;

			ChildForm.StartPosition	= FormStartPosition.Manual;
			ChildForm.Location		= main_form_location;

			ChildForm.Show();
		}

		/// <summary>
		/// Focuses a visible child form first and a visible message box last, so the message box
		/// ends up with focus.
		/// </summary>
		internal void MainFormActivated()
		{
			if ( MainForm != null )
				if ( MainForm.Visible )
				{
					if ( ChildForm != null )
						if ( ChildForm.Visible )
							ChildForm.Focus();

					if ( MessageBoxEx != null )
						if ( MessageBoxEx.Visible )
							MessageBoxEx.Focus();
				}
		}

		internal void ChildFormActivated()
		{
			if ( ChildForm != null )
				if ( ChildForm.Visible )
					if ( MessageBoxEx != null )
						if ( MessageBoxEx.Visible )
							MessageBoxEx.Focus();
		}

		internal void ChildFormClosed()
		{
			ChildForm	= null;

			// We need to redraw the MainForm since its PictureBox objects might have been overlaid
			// by the ChildForm Controls when the ChildForm was in the middle of being closed
			int width, height;
			Size s = MainForm.Size;
			width	= s.Width;
			height	= MainForm.Size.Height;

			// Changing the size by one pixel and then back forces a resize and layout, because
			// assigning the unchanged size alone is not a change.
			MainForm.Size	= new Size(width + 1, height + 1);
			MainForm.Size	= new Size(width, height);
		}
		#endregion

		#region MicroStation Identification methods
		/// <summary>
		/// Shows a 10x10 borderless form at screen (0,0), asks the host where that form is, and
		/// parses the reply as "x,y". A part that fails to parse stays 0; for example, "12,87"
		/// gives (12,87), and an empty reply when no messaging exists gives (0,0).
		/// </summary>
		internal Point GetMicroStationClientAreaOrigin()
		{
			Point	cav_origin = new Point(0, 0);

			// Create a window where we're going to send a GetWindowLocation message
			Form	get_origin_form;

			try
			{
				get_origin_form					= new Form();
				get_origin_form.FormBorderStyle	= System.Windows.Forms.FormBorderStyle.None;
				get_origin_form.Size			= new Size(10, 10);
				get_origin_form.StartPosition	= System.Windows.Forms.FormStartPosition.Manual;
				get_origin_form.Location		= new Point(0, 0);
			}
			catch
			{
				return cav_origin;
			}

			string	loc;
			string[] a;
			int		x, y;

			try
			{
				get_origin_form.Show();
				// We need to tell the host what the get_origin_form handle is so that the
				// UpdateAppWindow method can return the correct value
				this.SendMessage("SetAppWindowOwned:" + get_origin_form.Handle.ToString());
				loc								= this.SendMessage("GetWindowLocation:" + get_origin_form.Handle.ToString());
				a								= loc.Split(',');
				x								= 0;
				try
				{
					x							= int.Parse(a[0]);
				}
				catch
				{
				}
				y								= 0;
				try
				{
					y							= int.Parse(a[1]);
				}
				catch
				{
				}

				cav_origin.X					= x;
				cav_origin.Y					= y;
			}
			catch
			{
			}

			try
			{
				get_origin_form.Hide();
				get_origin_form					= null;
			}
			catch
			{
			}

			return cav_origin;
		}
		#endregion

		#region Messaging methods
		/// <summary>
		/// Returns "" when no messaging has been set up, so callers must treat "" as no reply.
		/// </summary>
		internal string SendMessage(string message)
		{
			if ( Messages == null )
				return "";

			return Messages.SendMessage(message);
		}

		internal void PostMessage(string message)
		{
			if ( Messages == null )
				return;

			Messages.PostMessage(message);
		}
		#endregion

		#region Message Box Methods
		internal void ShowMessageBox(string message)
		{
			this.ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		internal void ShowMessageBox(string message, MessageBoxIcon icon)
		{
			this.ShowMessageBox(message, MessageBoxButtons.OK, icon);
		}

		/// <summary>
		/// The shorter overloads all end in the five-argument form, using the fixed caption and
		/// default button 1 unless one is passed in.
		/// </summary>
		internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return this.ShowMessageBox(message, "Peltelin.Adhocs", buttons, icon, 1);
		}

		internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
		{
			return this.ShowMessageBox(message, "Peltelin.Adhocs", buttons, icon, default_button);
		}

		internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return this.ShowMessageBox(message, caption, buttons, icon, 1);
		}

		internal string ShowQuestionBox(string message, string caption, MessageBoxButtons buttons)
		{
			return this.ShowMessageBox(message, caption, buttons, MessageBoxIcon.Question, 1);
		}

		internal void ShowWarningBox(string message)
		{
			this.ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}

		/// <summary>
		/// If the custom warning box itself throws, the standard MessageBox shows the same text
		/// instead.
		/// </summary>
		internal void ShowExceptionBox(Exception ex)
		{
			try
			{
				this.ShowWarningBox(ex.Message + "\n\n" + ex.StackTrace);
			}
			catch
			{
				MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
			}
		}

		/// <summary>
		/// Returns the chosen button as a string: from MessageBoxEx.Show, or
		/// DialogResult.ToString() in the fallback (for example "OK"). Any exception while building
		/// or showing the custom box falls back to the standard MessageBox.
		/// </summary>
		internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
		{
			string		df;

			try
			{
				MessageBoxEx							= null;
				MessageBoxEx							= MessageBoxExManager.CreateMessageBox(null);
				MessageBoxEx.Caption					= caption;
				MessageBoxEx.Text						= message;
				MessageBoxEx.AddButtons(buttons);
				MessageBoxEx.SetDefaultButton(default_button);
				try
				{
					// Maps MessageBoxIcon to MessageBoxExIcon by member name; a name with no match
					// falls back to Information.
					object mtemp						= Enum.Parse(typeof(MessageBoxExIcon), icon.ToString());
					MessageBoxEx.Icon					= (MessageBoxExIcon)mtemp;
				}
				catch
				{
					MessageBoxEx.Icon					= MessageBoxExIcon.Information;
				}
				MessageBoxEx.SetApplicationObject(this);
				MessageBoxEx.DoLayout();

				int		x, y;
				x										= 0;
				y										= 0;
				// For example, a child at (260,155) that is 400 wide, with a box 300 wide, places
				// the box at (310,170).
				if ( this.ChildForm != null && this.ChildForm.Visible )
				{
					x									= this.ChildForm.Location.X + (this.ChildForm.Width / 2) - (MessageBoxEx.Width / 2);
					y									= this.ChildForm.Location.Y + 15;
				}
				else
				{
					x									= this.MainForm.Location.X + (this.MainForm.Width / 2) - (MessageBoxEx.Width / 2);
					y									= this.MainForm.Location.Y + 55;
				}
				MessageBoxEx.Location					= new Point(x, y);
				// MessageBoxEx stays set while Show runs, so the activation handlers can refocus
				// it, and it is cleared again once Show returns.
				df										= MessageBoxEx.Show(this.MainForm);
			}
			catch
			{
				DialogResult d							= MessageBox.Show(message, caption, buttons, icon);
				df										= d.ToString();
			}

			MessageBoxEx	= null;

			return df;
		}
		#endregion
	}
}
