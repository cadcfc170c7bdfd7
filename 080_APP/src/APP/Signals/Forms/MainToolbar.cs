/*
 * Small tool window holding a category drop-down filled from settings, a button that opens
 * PlaceNew for the chosen category and a button that starts a match command through App. The match
 * result comes back through EndCommand_MatchExisting, which parses a tag=id string and looks the
 * pay item up in settings. It then selects the item's category and opens PlaceNew prefilled.
 * Closing is routed through App messages rather than simply closing the form.
 */
namespace APP.Signals.Forms
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.IO;
	using System.Xml;
	using BRIVABEX.Helpers;

	public class MainToolbar : System.Windows.Forms.Form
	{
		#region Data Members

		/// <summary>
		/// Shared application object supplying Settings, messaging and child-form display.
		/// </summary>
		private Application				App;
		/// <summary>
		/// Set on the first Activated, so the title and category list are built once rather than on
		/// every reactivation.
		/// </summary>
		private bool					FormInitialized;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.ComboBox cboCategories;
		private System.Windows.Forms.Button btnPlaceNew;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.Button btnMatchExisting;
		private System.ComponentModel.IContainer components;

		#endregion

		#region Constructor(s)

		public MainToolbar(Application app)
		{
			//
			// Required for Windows Form Designer support
			//
			App = app;
			InitializeComponent();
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainToolbar));
			this.btnPlaceNew = new System.Windows.Forms.Button();
			this.btnMatchExisting = new System.Windows.Forms.Button();
			this.cboCategories = new System.Windows.Forms.ComboBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// btnPlaceNew
			// 
			this.btnPlaceNew.Image = ((System.Drawing.Image)(resources.GetObject("btnPlaceNew.Image")));
			this.btnPlaceNew.ImageAlign = System.Drawing.ContentAlignment.BottomRight;
			this.btnPlaceNew.Location = new System.Drawing.Point(167, 4);
			this.btnPlaceNew.Name = "btnPlaceNew";
			this.btnPlaceNew.Size = new System.Drawing.Size(24, 23);
			this.btnPlaceNew.TabIndex = 1;
			this.btnPlaceNew.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.toolTip1.SetToolTip(this.btnPlaceNew, "Add New Items to Design File");
			this.btnPlaceNew.Click += new System.EventHandler(this.btnPlaceNew_Click);
			// 
			// btnMatchExisting
			// 
			this.btnMatchExisting.Image = ((System.Drawing.Image)(resources.GetObject("btnMatchExisting.Image")));
			this.btnMatchExisting.ImageAlign = System.Drawing.ContentAlignment.BottomRight;
			this.btnMatchExisting.Location = new System.Drawing.Point(202, 4);
			this.btnMatchExisting.Name = "btnMatchExisting";
			this.btnMatchExisting.Size = new System.Drawing.Size(24, 23);
			this.btnMatchExisting.TabIndex = 2;
			this.btnMatchExisting.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.toolTip1.SetToolTip(this.btnMatchExisting, "Match Existing Item");
			this.btnMatchExisting.Click += new System.EventHandler(this.btnMatchExisting_Click);
			// 
			// cboCategories
			// 
			this.cboCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCategories.Items.AddRange(new object[] {
															   "Signal Structures"});
			this.cboCategories.Location = new System.Drawing.Point(3, 5);
			this.cboCategories.Name = "cboCategories";
			this.cboCategories.Size = new System.Drawing.Size(160, 21);
			this.cboCategories.TabIndex = 0;
			this.toolTip1.SetToolTip(this.cboCategories, "Pay Item Categories");
			// 
			// groupBox2
			// 
			this.groupBox2.Location = new System.Drawing.Point(196, -8);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(2, 40);
			this.groupBox2.TabIndex = 4;
			this.groupBox2.TabStop = false;
			// 
			// toolTip1
			// 
			this.toolTip1.ShowAlways = true;
			// 
			// MainToolbar
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(231, 30);
			this.Controls.Add(this.cboCategories);
			this.Controls.Add(this.btnMatchExisting);
			this.Controls.Add(this.btnPlaceNew);
			this.Controls.Add(this.groupBox2);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MainToolbar";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = " PELTELIN Signals";
			this.Deactivate += new System.EventHandler(this.MainToolbar_Deactivate);
			this.Activated += new System.EventHandler(this.MainToolbar_Activated);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainToolbar_FormClosing);
			this.ResumeLayout(false);

		}
		#endregion

		#region Event Handlers

		private void MainToolbar_Activated(object sender, System.EventArgs e)
		{
			if (FormInitialized == false)
			{
				FormInitialized = true;

				// Set the official window title
				String full_version = BRIVABEX.Versioning.VersionInformation.FullVersion;
				String[] arr = full_version.Split(' ');
				// The title becomes the text before the first space of the full version string,
				// replacing the designer's title.
				this.Text = arr[0];
				
				// Replaces the designer's placeholder item with categories from settings, which
				// must already be loaded.
				LoadCategoriesList();
			}

			// Runs on every activation, including the first.
			App.MainFormActivated();
		}

		private void MainToolbar_Deactivate(object sender, System.EventArgs e)
		{
			// Switching TopMost on and then off brings the toolbar to the front without leaving it
			// permanently topmost.
			this.TopMost = true;
			this.TopMost = false;
		}

		private void btnPlaceNew_Click(object sender, System.EventArgs e)
		{
			int category_index = cboCategories.SelectedIndex;
			// SelectedIndex is -1 when nothing is chosen, and then the click does nothing.
			if (category_index >= 0)
			{
				// The combo position is used as the Category index, which matches only while no
				// category is skipped for a blank display name.
				PlaceNew dlg = new PlaceNew(App, category_index);
				App.ShowChildForm(dlg);
			}
		}

		private void btnMatchExisting_Click(object sender, System.EventArgs e)
		{
			// This only starts the command; the result arrives later in EndCommand_MatchExisting.
			App.SendMessage("StartCommand_MatchExisting");
		}

		#endregion

		#region Private/Internal Methods

		/// <summary>
		/// " SIG-1 = 42 " trims and splits into tag SIG-1 and id 42. Input such as a=b=c gives
		/// three parts and is ignored, as is any empty part. Every failure, including an exception
		/// from null input, returns silently.
		/// </summary>
		internal void EndCommand_MatchExisting(string payitem_tag_string)
		{
			try
			{
				payitem_tag_string = payitem_tag_string.Trim();
				if (payitem_tag_string.Length <= 0)
				{
					return;
				}

				string[] arr = payitem_tag_string.Split('=');
				if (arr.Length != 2)
				{
					return;
				}

				string tag_mapping = arr[0];
				tag_mapping = tag_mapping.Trim();

				string payitem_id = arr[1];
				payitem_id = payitem_id.Trim();

				if ((tag_mapping.Length <= 0) || (payitem_id.Length <= 0))
				{
					return;
				}

				XmlNode payitem_node = App.Settings.GetPayItemNode(tag_mapping);
				if (payitem_node == null)
				{
					return;
				}

				// A pay item's parent is its Category element.
				XmlNode category_node = payitem_node.ParentNode;
				if (category_node == null)
				{
					return;
				}

				int category_index = XmlHelper.GetNodeIndex(category_node);
				if (category_index < 0)
				{
					return;
				}

				// An out-of-range index throws here, and the catch swallows it.
				this.cboCategories.SelectedIndex = category_index;

				PlaceNew dlg = new PlaceNew(App, category_index, tag_mapping, payitem_id);
				App.ShowChildForm(dlg);
			}
			catch
			{}
		}

		private void LoadCategoriesList()
		{
			// Selection and text are reset so no stale choice survives the reload.
			cboCategories.SelectedIndex = -1;
			cboCategories.Text = "";
			cboCategories.Items.Clear();

			XmlNodeList node_list = App.Settings.GetCategoryNodes();
			if (node_list == null)
			{
				return;
			}

			foreach (XmlNode payitem_node in node_list)
			{
				string display_name = XmlHelper.GetAttributeValue(payitem_node, "display");

				display_name = display_name.Trim();
				// Categories with a blank display name are left out of the list.
				if (display_name.Length <= 0)
				{
					continue;
				}

				cboCategories.Items.Add(display_name);
			}

			// A single category is selected automatically so Place New works at once; with more,
			// the user must choose.
			if (cboCategories.Items.Count == 1)
			{
				cboCategories.SelectedIndex = 0;
			}
		}

		#endregion

		#region Events

		private void MainToolbar_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// An empty reply closes the startup form and lets this close proceed. Otherwise the
			// close request is sent and this form's own close is cancelled.
			string full_path = App.SendMessage("GetMdlFullPath");

			if (full_path == "")
			{
				App.StartupForm.Close();
				return;
			}

			// Tell the main Kernel to Close Down
			string message = App.SendMessage("CloseApplication");
			// Any non-empty reply to CloseApplication is shown as a warning.
			if (message.Length > 0)
			{
				App.ShowWarningBox(message);
			}

			// Cancel the form from being immediately closed
			e.Cancel = true;
		}

		#endregion
	}
}
