/*
 * Shows each configured command button as a small borderless form holding one image, loaded from
 * an XML file. Buttons builds the list from two configuration values and calls LoadButton on each
 * form, which sizes the form, sets its image and moves it on screen. Mouse events from the form
 * and its nested panels go to shared down, move and up handlers. These handlers share
 * LeftButtonDown, MouseDownPoint and SavedFormLocation, so a left-drag anywhere moves the form.
 * Only a release on the image panel without any movement sends Button_Command to the application;
 * a release on the margins just ends the drag.
 */
using System;
using System.Xml;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Drawing2D;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using APP.Bradelio;
using BRIVABEX;
using BRIVABEX.Helpers;

namespace APP.Bradelio.Buttons
{ 
	internal class ButtonForm : System.Windows.Forms.Form
	{
		private Application App;
		private System.Drawing.Point MouseDownPoint = new System.Drawing.Point(0, 0);
		private bool LeftButtonDown = false;
		private System.Drawing.Point SavedFormLocation = new System.Drawing.Point(0, 0);
		private DevComponents.DotNetBar.PanelEx panelEx1;
		private System.Windows.Forms.Timer ShowTimer;
		internal bool HasFocus = false;
		internal XmlDocument Doc = null;
		internal string DocPath;
		internal string Button_Name;
		internal int Button_Width;
		internal int Button_Height;
		internal string Button_ImageName;
		internal string Button_ImageFilepath;
		internal string Button_Command;
		internal bool Button_ToolSettings;
		private DevComponents.DotNetBar.PanelEx panelEx2;
		private System.Windows.Forms.Panel panel1;
		private System.ComponentModel.Container components = null;
		 
		internal ButtonForm(Application app)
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ButtonForm));
			this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
			this.panelEx2 = new DevComponents.DotNetBar.PanelEx();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panelEx2.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelEx1
			// 
			this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
			this.panelEx1.Cursor = System.Windows.Forms.Cursors.Hand;
			this.panelEx1.Location = new System.Drawing.Point(8, 8);
			this.panelEx1.Name = "panelEx1";
			this.panelEx1.Size = new System.Drawing.Size(32, 32);
			this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.panelEx1.Style.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("panelEx1.Style.BackgroundImage")));
			this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.panelEx1.Style.GradientAngle = 90;
			this.panelEx1.TabIndex = 3;
			this.panelEx1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.panelEx1_MouseUp);
			this.panelEx1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.panelEx1_MouseMove);
			this.panelEx1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panelEx1_MouseDown);
			// 
			// panelEx2
			// 
			this.panelEx2.CanvasColor = System.Drawing.SystemColors.Control;
			this.panelEx2.Controls.Add(this.panel1);
			this.panelEx2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelEx2.DockPadding.All = 2;
			this.panelEx2.Location = new System.Drawing.Point(0, 0);
			this.panelEx2.Name = "panelEx2";
			this.panelEx2.Size = new System.Drawing.Size(48, 48);
			this.panelEx2.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.panelEx2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.panelEx2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.panelEx2.Style.Border = DevComponents.DotNetBar.eBorderType.Etched;
			this.panelEx2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.panelEx2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.panelEx2.Style.GradientAngle = 90;
			this.panelEx2.TabIndex = 4;
			this.panelEx2.MouseMove += new System.Windows.Forms.MouseEventHandler(this.panelEx2_MouseMove);
			this.panelEx2.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Margin_MouseUp);
			this.panelEx2.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panelEx2_MouseDown);
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.White;
			this.panel1.Controls.Add(this.panelEx1);
			this.panel1.Cursor = System.Windows.Forms.Cursors.Hand;
			this.panel1.Location = new System.Drawing.Point(2, 2);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(38, 38);
			this.panel1.TabIndex = 4;
			this.panel1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.panel1_MouseMove);
			this.panel1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Margin_MouseUp);
			this.panel1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panel1_MouseDown);
			// 
			// ButtonForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(48, 48);
			this.Controls.Add(this.panelEx2);
			this.Cursor = System.Windows.Forms.Cursors.Hand;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "ButtonForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "BRADELIO";
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ButtonForm_MouseDown);
			this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Margin_MouseUp);
			this.Load += new System.EventHandler(this.ButtonForm_Load);
			this.Closed += new System.EventHandler(this.ButtonForm_Closed);
			this.Activated += new System.EventHandler(this.ButtonForm_Activated);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ButtonForm_MouseMove);
			this.Deactivate += new System.EventHandler(this.ButtonForm_Deactivate);
			this.panelEx2.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		 
		internal void SetSize(int width, int height)
		{
			// The form is 7 px larger than the button in each direction, and panel1 is inset 3 px.
			// For example, a 32x32 button gives a 39x39 form.
			this.Size = new Size(width + 7, height + 7);
			this.panel1.Location = new Point(3, 3);
			this.panel1.Size = new Size(width, height);
			// The image panel sits at panel1's origin and has the same size, so the image covers
			// the white panel exactly.
			this.panelEx1.Location = new Point(0, 0);
			this.panelEx1.Size = new Size(width, height);
			this.Button_Width = width;
			this.Button_Height = height;
		}

		/// <summary>
		/// DocPath must already be set, because the image file is resolved against its directory.
		/// If the file does not exist, the resource image from InitializeComponent stays in place.
		/// </summary>
		internal void SetImage(string image_name)
		{
			// Path is relative to the button file.
			FileInfo fi = new FileInfo(this.DocPath);
			this.Button_ImageName = image_name;
			this.Button_ImageFilepath = System.IO.Path.Combine(fi.DirectoryName, image_name);
			if (File.Exists(this.Button_ImageFilepath))
				this.panelEx1.Style.BackgroundImage = Image.FromFile(this.Button_ImageFilepath);
		}
		internal bool LoadButton(string filepath)
		{
			XmlDocument doc = null;
			try
			{
				doc = new XmlDocument();
				doc.Load(filepath);
			}
			catch
			{
				// An unreadable or malformed file returns false before any field is changed, and
				// Buttons then does not add the form to its list.
				return false;
			}

			this.Doc = doc;
			this.DocPath = filepath;

			// All settings are attributes of the root Button element. Width and height default to
			// 32, and toolsettings defaults to false.
			this.Button_Width = XmlHelper.GetAttributeValueAsInt(doc, "/Button", "width", 32);
			this.Button_Height = XmlHelper.GetAttributeValueAsInt(doc, "/Button", "height", 32);
			this.Button_ImageName = XmlHelper.GetAttributeValue(doc, "/Button", "image");
			this.Button_Command = XmlHelper.GetAttributeValue(doc, "/Button", "command");
			this.Button_ToolSettings = XmlHelper.GetAttributeValueAsBool(doc, "/Button", "toolsettings", false);

			this.SetSize(this.Button_Width, this.Button_Height);
			this.SetImage(this.Button_ImageName);

			// This moves the form from the off-screen spot used by Buttons to a fixed visible
			// position.
			this.Location = new Point(100, 100);

			// Timer is used to check if Form has focus.
			this.ShowTimer = new Timer();
			this.ShowTimer.Interval = 250;
			this.ShowTimer.Tick += new System.EventHandler(this.ShowTimer_Tick);
			this.ShowTimer.Start();
			return true;
		}

		private void ButtonForm_Load(object sender, System.EventArgs e)
		{
			// The native handle is sent as decimal text after the message prefix.
			App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
		}

		private void ShowTimer_Tick(object sender, System.EventArgs e)
		{
		}
		

		// DOWN
		private void MouseDownHandler(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				this.LeftButtonDown = true;
				// Screen coordinates from Control.MousePosition are used instead of e.Location, so
				// the offset stays correct whichever child control raised the event and while the
				// form moves under the cursor.
				this.MouseDownPoint = new Point(Control.MousePosition.X, Control.MousePosition.Y);
				this.SavedFormLocation = this.App.GetRelativeLocation(this);
			}
		}
		// MOVE
		private void MouseMoveHandler(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (this.LeftButtonDown == true)
			{
				// Calculate offset and change the form's location.
				int ox = Control.MousePosition.X - this.MouseDownPoint.X;
				int oy = Control.MousePosition.Y - this.MouseDownPoint.Y;
				int new_x = this.SavedFormLocation.X + ox;
				int new_y = this.SavedFormLocation.Y + oy;
				this.Location = new Point(new_x, new_y);
			}
		}

		// UP
		private void MouseUpHandler(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				// If the form hasn't moved, run program.
				Point new_location = this.App.GetRelativeLocation(this);
				// Any movement, even of 1 px, counts as a drag and suppresses the command.
				if ((new_location.X == this.SavedFormLocation.X) && (new_location.Y == this.SavedFormLocation.Y))
				{
					this.App.SendAppKeyin(this.Button_Command);
				}
				this.LeftButtonDown = false;

			}
		}

		private void ButtonForm_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseDownHandler(sender, e); 
		}

		private void ButtonForm_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseMoveHandler(sender, e); 
		}

		private void buttonX1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseDownHandler(sender, e); 
		}

		private void buttonX1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseMoveHandler(sender, e); 
		}

		private void button1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseDownHandler(sender, e); 
		}

		private void button1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseMoveHandler(sender, e); 
		}

		private void panelEx1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseDownHandler(sender, e); 
		}

		private void panelEx1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseMoveHandler(sender, e); 		
		}

		private void ButtonForm_Activated(object sender, System.EventArgs e)
		{
			this.HasFocus = true;
		}

		private void ButtonForm_Deactivate(object sender, System.EventArgs e)
		{
			this.HasFocus = false;
		}

		private void panel1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseDownHandler(sender, e); 
		}

		private void panel1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseMoveHandler(sender, e); 		
		}

		private void panelEx2_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseDownHandler(sender, e); 	
		}
		
		private void panelEx2_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseMoveHandler(sender, e); 	
		}

		private void panelEx1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.MouseUpHandler(sender, e);
		}

		/// <summary>
		/// A release on the margin panels or the form only ends a drag and never sends the command.
		/// </summary>
		private void Margin_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
				this.LeftButtonDown = false;
		}

		private void ButtonForm_Closed(object sender, System.EventArgs e)
		{
			// The timer is only created in LoadButton, so it is null if the form closes before a
			// button is loaded.
			if (this.ShowTimer != null)
			{
				this.ShowTimer.Stop();
				this.ShowTimer = null;
			}
		}
	}

	internal class Buttons
	{
		private Application App;
		private ArrayList ButtonForms;
		internal Buttons(Application app)
		{
			this.App = app;
		}

		internal void LoadButtons()
		{
			// Each call starts a new list.
			ButtonForms = new ArrayList();
			string dir_config = App.ExpandConfigValue("CM_CMDBUTTON_DIR");
			string list_config = App.ExpandConfigValue("CM_CMDBUTTON_LIST");

			string[] dirs = dir_config.Split(';');
			string[] buttons_list = list_config.Split(';');
			foreach (string button in buttons_list)
			{
				foreach (string dir in dirs)
				{
					// For example, the name "Move" with dirs "C:\a;C:\b" checks C:\a\Move.xml and
					// then C:\b\Move.xml. The first existing file wins.
					string filepath = Path.Combine(dir, button + ".xml");
					if (File.Exists(filepath))
					{
						ButtonForm bform = new ButtonForm(App);
						// Hide the window somewhere off the canvas.
						bform.Location = new Point(-1000, -1000);
						// The form is shown before LoadButton while it is parked off-canvas, so
						// its Load handler sends the handle before the button becomes visible.
						bform.Show();
						// If the first matching file fails to load, later directories are not
						// tried for that name.
						if (!bform.LoadButton(filepath))
							break;
						ButtonForms.Add(bform);
						break;
					}
				
				}
			}
		}
	}
}
