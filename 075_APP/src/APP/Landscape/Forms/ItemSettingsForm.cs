/*
 * Shows one landscape item's attributes and dynamic fields in a modal dialog. The dialog is
 * read-only for global and dgn items and editable for project items. Each Show method runs its
 * Build method, then disables the main form and hides the project manager until the dialog closes.
 * A Build method finds the item node by id, records its settings group and name, and looks up the
 * matching category node in the global document. It then fills the fixed controls and has
 * App.BuildMethods add per-field controls to panDynamicFields. In edit mode, OK checks the
 * settings name and the shortcut before copying values into the project manager's current grid row
 * and saving.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Xml;

namespace APP.Landscape.Forms
{
	/// <summary>
	/// Summary description for ItemSettingsForm.
	/// </summary>
	internal class ItemSettingsForm : Form
	{
		/// <summary>
		/// DrawCell reads these two to find the Setting node. Build methods set both, and a combo
		/// selection replaces the name.
		/// </summary>
		private string ItemSettingsGroup = "";
		private string ItemSettingsName = "";

		/// <summary>
		/// Category element from the global document, found as the item's grandparent
		/// (Category/Items/Item). It is null when the global lookup fails in the dgn or project
		/// builds.
		/// </summary>
		private System.Xml.XmlNode CategoryNode;
		private System.Xml.XmlNode ItemNode;

		/// <summary>
		/// Holds the handler added in the constructor so that Closing removes that same handler
		/// from MainForm.Activated.
		/// </summary>
		System.EventHandler ToolbarActivated_EventHandler;

		private Application App;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtID;
		private System.Windows.Forms.Label label2;
		internal System.Windows.Forms.TextBox txtShortcut;
		private System.Windows.Forms.TextBox txtSettingsGroup;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.CheckBox chkObsolete;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Panel panDynamicFields;
		private System.Windows.Forms.ComboBox cboSettingsName;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;


		/// <summary>
		/// Set by BuildItemFields. When false, OK just closes the dialog without validating or
		/// saving.
		/// </summary>
		private bool bAllowSave;
		private System.Windows.Forms.Label label6;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Panel panImage;

		internal ItemSettingsForm(Application app)
		{
			//
			// Required for Windows Form Designer support
			//
			App = app;
			InitializeComponent();

			ToolbarActivated_EventHandler = new System.EventHandler(Toolbar_Activated);
			// Whenever the main form is activated, Toolbar_Activated brings this dialog forward.
			// The subscription lasts until Closing.
			App.MainForm.Activated += ToolbarActivated_EventHandler;
		}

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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.txtID = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtShortcut = new System.Windows.Forms.TextBox();
			this.txtSettingsGroup = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.chkObsolete = new System.Windows.Forms.CheckBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.panDynamicFields = new System.Windows.Forms.Panel();
			this.cboSettingsName = new System.Windows.Forms.ComboBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.label6 = new System.Windows.Forms.Label();
			this.panImage = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(12, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 19);
			this.label1.TabIndex = 0;
			this.label1.Text = "ID";
			// 
			// txtID
			// 
			this.txtID.Location = new System.Drawing.Point(112, 8);
			this.txtID.Name = "txtID";
			this.txtID.Size = new System.Drawing.Size(52, 20);
			this.txtID.TabIndex = 0;
			this.txtID.Text = "";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(12, 27);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(100, 19);
			this.label2.TabIndex = 2;
			this.label2.Text = "Shortcut";
			// 
			// txtShortcut
			// 
			this.txtShortcut.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtShortcut.Location = new System.Drawing.Point(112, 27);
			this.txtShortcut.Name = "txtShortcut";
			this.txtShortcut.Size = new System.Drawing.Size(52, 20);
			this.txtShortcut.TabIndex = 1;
			this.txtShortcut.Text = "";
			// 
			// txtSettingsGroup
			// 
			this.txtSettingsGroup.Location = new System.Drawing.Point(112, 46);
			this.txtSettingsGroup.Name = "txtSettingsGroup";
			this.txtSettingsGroup.Size = new System.Drawing.Size(144, 20);
			this.txtSettingsGroup.TabIndex = 2;
			this.txtSettingsGroup.Text = "";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(12, 46);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(100, 19);
			this.label3.TabIndex = 5;
			this.label3.Text = "Settings Group";
			// 
			// chkObsolete
			// 
			this.chkObsolete.Location = new System.Drawing.Point(112, 84);
			this.chkObsolete.Name = "chkObsolete";
			this.chkObsolete.Size = new System.Drawing.Size(28, 19);
			this.chkObsolete.TabIndex = 4;
			// 
			// label4
			// 
			this.label4.ForeColor = System.Drawing.Color.Red;
			this.label4.Location = new System.Drawing.Point(12, 65);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(100, 19);
			this.label4.TabIndex = 7;
			this.label4.Text = "Settings Name";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(12, 84);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(100, 19);
			this.label5.TabIndex = 9;
			this.label5.Text = "Obsolete";
			// 
			// panDynamicFields
			// 
			this.panDynamicFields.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.panDynamicFields.AutoScroll = true;
			this.panDynamicFields.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panDynamicFields.Location = new System.Drawing.Point(8, 108);
			this.panDynamicFields.Name = "panDynamicFields";
			this.panDynamicFields.Size = new System.Drawing.Size(435, 268);
			this.panDynamicFields.TabIndex = 5;
			// 
			// cboSettingsName
			// 
			this.cboSettingsName.Location = new System.Drawing.Point(112, 65);
			this.cboSettingsName.Name = "cboSettingsName";
			this.cboSettingsName.Size = new System.Drawing.Size(144, 21);
			this.cboSettingsName.TabIndex = 10;
			this.cboSettingsName.Text = "cboSettingsName";
			this.cboSettingsName.SelectedIndexChanged += new System.EventHandler(this.cboSettingsName_SelectedIndexChanged);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnOK.Location = new System.Drawing.Point(264, 384);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(84, 28);
			this.btnOK.TabIndex = 11;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnCancel.Location = new System.Drawing.Point(356, 384);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(84, 28);
			this.btnCancel.TabIndex = 12;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// label6
			// 
			this.label6.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label6.Location = new System.Drawing.Point(12, 384);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(124, 40);
			this.label6.TabIndex = 13;
			this.label6.Text = "NOTE: Fields in RED are Required Fields";
			// 
			// panImage
			// 
			this.panImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panImage.Location = new System.Drawing.Point(296, 4);
			this.panImage.Name = "panImage";
			this.panImage.Size = new System.Drawing.Size(128, 100);
			this.panImage.TabIndex = 14;
			// 
			// ItemSettingsForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(449, 417);
			this.Controls.Add(this.panImage);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.cboSettingsName);
			this.Controls.Add(this.panDynamicFields);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.chkObsolete);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.txtSettingsGroup);
			this.Controls.Add(this.txtShortcut);
			this.Controls.Add(this.txtID);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(324, 324);
			this.Name = "ItemSettingsForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Closing += new System.ComponentModel.CancelEventHandler(this.ItemSettingsForm_Closing);
			this.Load += new System.EventHandler(this.ItemSettingsForm_Load);
			this.Closed += new System.EventHandler(this.ItemSettingsForm_Closed);
			this.ResumeLayout(false);

		}
		#endregion

		#region Form Events

		private void ItemSettingsForm_Load (object sender, System.EventArgs e)
		{
			// Passes this window's handle to the application as text after the command prefix.
			App.SendMessage("SetAppWindowOwned:" + this.Handle);
		}

		private void ItemSettingsForm_Closing (object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Unsubscribes before closing so the main form no longer activates this dialog.
			App.MainForm.Activated -= ToolbarActivated_EventHandler;
			App.MainForm.Focus();
		}

		private void ItemSettingsForm_Closed (object sender, System.EventArgs e)
		{
			// Remove the paste of the Cell Element from vba back to here
			App.SendMessage("UnloadCellVba");
		}

		private void Toolbar_Activated (object sender, System.EventArgs e)
		{
			// Only a visible dialog is brought forward.
			if (this.Visible)
				this.Activate();
		}

		#endregion

		#region Global Document Methods

		internal void BuildGlobalItemView (string item_id)
		{
			this.Text = "Global Settings - View Item (read-only)";
			// The item must exist. An unmatched id leaves ItemNode null, and the ParentNode access
			// below then throws.
			ItemNode = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + item_id + "']");
			ItemSettingsGroup = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ItemNode, "settings_group");
			ItemSettingsName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ItemNode, "setting_name");
			CategoryNode = ItemNode.ParentNode.ParentNode;
			BuildItemView (ItemNode);
		}

		internal void ShowGlobalItemView (string item_id)
		{
			this.BuildGlobalItemView (item_id);
			// ShowDialog blocks until the dialog closes. Only then is the main form re-enabled and
			// the project manager shown again.
			App.MainForm.HideProjectManager();
			App.MainForm.MoveChildForms();
			App.MainForm.Enabled = false;
			this.ShowDialog();
			App.MainForm.Enabled = true;
			App.MainForm.ShowProjectManager();
		}

		#endregion

		#region Dgn Document Methods

		internal void BuildDgnItemView (string item_id)
		{
			this.Text = "Dgn Settings - View Item (read-only)";
			// The dgn document is searched by unique_id, but the global lookup below uses the dgn
			// item's ref_id.
			XmlNode dgn_item_node = App.DgnDocument.SelectSingleNode("//Categories/Category/Items/Item[@unique_id='" + item_id + "']");
			ItemSettingsGroup = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(dgn_item_node, "settings_group");
			ItemSettingsName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(dgn_item_node, "setting_name");
			// A missing global item makes ItemNode null and ParentNode throw. The catch clears
			// both nodes so the view still builds from the dgn node.
			try
			{
				ItemNode = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + BRIVABEX.Helpers.XmlHelper.GetAttributeValue(dgn_item_node, "ref_id") + "']");
				CategoryNode = ItemNode.ParentNode.ParentNode;
			}
			catch
			{
				ItemNode = null;
				CategoryNode = null;
			}
			BuildItemView (dgn_item_node);
		}

		internal void ShowDgnItemView (string unique_id)
		{
			this.BuildDgnItemView (unique_id);
			App.MainForm.HideProjectManager();
			App.MainForm.MoveChildForms();
			App.MainForm.Enabled = false;
			this.ShowDialog();
			App.MainForm.Enabled = true;
			App.MainForm.ShowProjectManager();
		}

		#endregion

		#region Project Document Methods

		internal void BuildProjectItemEdit (string item_id)
		{
			this.Text = "Project Settings - Edit Item";
			// The same ref_id selects the project item here and the global item below.
			XmlNode proj_item_node = App.ProjectDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + item_id + "']");
			ItemSettingsGroup = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(proj_item_node, "settings_group");
			ItemSettingsName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(proj_item_node, "setting_name");
			try
			{
				ItemNode = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + item_id + "']");
				CategoryNode = ItemNode.ParentNode.ParentNode;
			}
			catch
			{
				ItemNode = null;
				CategoryNode = null;
			}
			BuildItemEdit (proj_item_node);
		}

		internal void ShowProjectItemEdit (string item_id)
		{
			this.BuildProjectItemEdit (item_id);
			App.MainForm.HideProjectManager();
			App.MainForm.MoveChildForms();
			App.MainForm.Enabled = false;
			this.ShowDialog();
			App.MainForm.Enabled = true;
			App.MainForm.ShowProjectManager();
		}

		#endregion

		#region Build and Dynamic Item Methods

		internal void BuildItemView (XmlNode item_node)
		{
			// Keeps a title already set by a Build caller. Only an empty title gets this default.
			if (this.Text.Length <= 0)
				this.Text = "Item Settings (read-only)";

			BuildItemFields (item_node, false);
		}

		internal void BuildItemEdit (XmlNode item_node)
		{
			if (this.Text.Length <= 0)
				this.Text = "Item Settings";
			
			BuildItemFields (item_node, true);
		}

		private void BuildItemFields (XmlNode item_node, bool allow_edit)
		{
			bAllowSave = allow_edit;
			// The category name comes from the item's grandparent in whichever document supplied
			// the node. It drives both the settings-group lookup and the dynamic fields.
			string category_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node.ParentNode.ParentNode, "name");
			string ref_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "ref_id");
			string shortcut = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "shortcut");
			string settings_group = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "settings_group");
			string settings_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "setting_name");
			bool obsolete = BRIVABEX.Helpers.XmlHelper.GetAttributeBoolValue(item_node, "obsolete", false);

			txtID.Text = ref_id;
			txtShortcut.Text = shortcut;
			txtSettingsGroup.Text = settings_group;

			// The list holds the name attribute of each child of the matched SettingsGroup and
			// stays empty if none is found. Setting Text afterwards selects an exactly matching
			// entry; a name not in the list leaves SelectedIndex at -1.
			cboSettingsName.Items.Clear();
			XmlNode settings_group_node = SelectSettingsGroupNode (category_name, settings_group);
			if (settings_group_node != null)
			foreach (XmlNode setting_node in settings_group_node.ChildNodes)
			{
				cboSettingsName.Items.Add(BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "name"));
			}
			cboSettingsName.Text = settings_name;
			chkObsolete.Checked = obsolete;

			// Only the shortcut and the settings name can ever be edited. ID, group and obsolete
			// stay locked.
			txtID.ReadOnly = true;
			txtShortcut.ReadOnly = !allow_edit;
			txtSettingsGroup.ReadOnly = true;
			cboSettingsName.Enabled = allow_edit;
			chkObsolete.Enabled = false;

			// Fills the panel and leaves its size in panDynamicFields.Tag as "width,height".
			App.BuildMethods.BuildDynamicItemFields (panDynamicFields, item_node, category_name, allow_edit);

			string dims = panDynamicFields.Tag.ToString();
			string[] lengths = dims.Split(',');
			// Resizes the form so its client area fits the panel size. Example: a Tag of "400,250"
			// gives a client width of 400+16=416 and a client height of 250+160=410.
			this.Width = int.Parse(lengths[0]) + 16 + (this.Width - this.ClientSize.Width);
			this.Height = int.Parse(lengths[1]) + (this.Height - this.ClientSize.Height) + 160;
		}

		private XmlNode SelectSettingsGroupNode (string category_name, string settings_group_name)
		{
			XmlNode settings_group = null;

			try
			{
				// Absolute path from the document root, with names quoted by XPathLiteral. Any
				// XPath error is swallowed, and the method returns null.
				string xpath = "/LandscapeGlobalDocument/Categories/Category[@name=" +
					XPathLiteral(category_name) + "]/SettingsGroups/SettingsGroup[@name=" +
					XPathLiteral(settings_group_name) + "]";

				settings_group = App.GlobalDocument.SelectSingleNode(xpath);
			}
			catch
			{
			}

			return settings_group;
		}

		#endregion
		
		#region Button Events

		private void btnOK_Click (object sender, System.EventArgs e)
		{
			if (bAllowSave)
			{
				// Requires a selected list entry; SelectedIndex -1 means none is selected.
				if (cboSettingsName.SelectedIndex == -1)
				{
					string msg = "Settings Name is Required.";
					System.Windows.Forms.MessageBox.Show(msg, "Settings Name Required", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
					return;
				}
				
				// Returns an error message, and an empty string means the shortcut is free.
				string msg1 = ShortcutIsUnique (txtID.Text, txtShortcut.Text);
				if (msg1.Length > 0)
				{
					System.Windows.Forms.MessageBox.Show(msg1, "Duplicate Shortcut", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
					return;
				}

				// Runs only after both checks pass. A failed check returns and leaves the dialog
				// open.
				SaveSettings();
			}

			this.Close();
        }

		private void btnCancel_Click (object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void SaveSettings ()
		{
			// The values are written to the grid's current row.
			int index = App.MainForm.ProjectManager.dgProjectItems.CurrentRowIndex;
			DataView dv = (DataView)App.MainForm.ProjectManager.dgProjectItems.DataSource;
			if (dv != null)
			{
				string search_ref_id = dv[index]["ref_id"].ToString();

				// Expects the panel to hold label/value pairs named PREFIX_n, with n starting at
				// 1. Example: lbl_1, txt_1, lbl_2, chk_2 give col_cnt 2, names from the labels,
				// and values of the text box text and "True" or "False".
				int col_cnt = panDynamicFields.Controls.Count / 2;
				string[] proj_col_names = new string[col_cnt];
				string[] proj_col_values = new string[col_cnt];
				foreach (Control v in panDynamicFields.Controls)
				{
					string name = v.Name;
					int pos = name.IndexOf("_");
					// Names need at least two characters before the underscore; other controls are
					// skipped.
					if (pos > 1)
					{
						string type = name.Substring(0, pos);
						type = type.ToUpper();
						int ndx = int.Parse(name.Substring(pos + 1));
						if (type == "LBL")
							proj_col_names[ndx - 1] = v.Text;
						else if (type == "CHK")
							proj_col_values[ndx - 1] = ((CheckBox)v).Checked.ToString();
						else
							proj_col_values[ndx - 1] = v.Text;
					}
				}

				// The view is editable only while these writes run, then locked again.
				dv.AllowEdit = true;
				dv[index]["Shortcut"] = txtShortcut.Text;
				dv[index]["Setting"] = cboSettingsName.Text;
				for (int i = 0; i < col_cnt; i++)
				{
                    // Boolean columns get the checkbox's "True" or "False" parsed back into a
                    // bool. Other columns receive the string.
                    if (dv.Table.Columns[proj_col_names[i]].DataType.ToString() == "System.Boolean")
                    {
                        dv[index][proj_col_names[i]] = bool.Parse(proj_col_values[i]);
                    }
                    else
                    {
                        dv[index][proj_col_names[i]] = proj_col_values[i];
                    }
				}
				dv.AllowEdit = false;
				App.MainForm.ProjectManager.SaveLandscapeProjectDocument();
			}
		}

		#endregion
		
		#region Helper Methods

		private string ShortcutIsUnique (string ref_id, string shortcut_text)
		{
			string msg = "";
			// An empty shortcut is always accepted.
			if (shortcut_text.Length == 0) return msg;

			// Matching against stored attributes is exact, so the text is upper-cased first.
			shortcut_text = shortcut_text.ToUpper();
			XmlNodeList item_nodes = SelectItemNodesByShortcut (shortcut_text, App.ProjectDocument);
			// The item's own ref_id is skipped so that keeping its current shortcut passes. The
			// project document is checked first, and the first conflict found is reported.
			foreach (XmlNode item_node in item_nodes)
			{
				string curr_ref_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "ref_id");
				if (curr_ref_id.CompareTo(ref_id) != 0)
				{
					msg = "Shortcut " + shortcut_text;
					msg = msg + " is already being used in the Peltelin.Landscape.Project.xml settings file ";
					msg = msg + "for item id ";
					msg = msg + curr_ref_id;
					msg = msg + ".  Use a different shortcut.";

					return msg;
				}
			}

			item_nodes = SelectItemNodesByShortcut (shortcut_text, App.GlobalDocument);
			foreach (XmlNode item_node in item_nodes)
			{
				string curr_ref_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node, "ref_id");
				if (curr_ref_id.CompareTo(ref_id) != 0)
				{
					msg = "Shortcut " + shortcut_text;
					msg = msg + " is already being used in the Peltelin.Landscape.Global.xml settings file ";
					msg = msg + "for item id ";
					msg = msg + curr_ref_id;
					msg = msg + ".  Use a different shortcut.";
					return msg;
				}
			}

			return msg;
		}

		private XmlNodeList SelectItemNodesByShortcut (string shortcut_text, XmlDocument doc)
		{
			XmlNodeList item_nodes = null;
			try
			{
				item_nodes = doc.SelectNodes("//Categories/Category/Items/Item[@shortcut=" + XPathLiteral(shortcut_text) + "]");
			}
			catch
			{
			}

			return item_nodes;
		}

		/// <summary>
		/// XPath 1.0 string literals have no escape, so this picks a quote type the value lacks. If
		/// both appear, apostrophes are spliced in with concat: a'b"c becomes
		/// concat('a',"'",'b"c').
		/// </summary>
		private static string XPathLiteral (string value)
		{
			if (value.IndexOf('\'') < 0)
				return "'" + value + "'";
			if (value.IndexOf('"') < 0)
				return "\"" + value + "\"";
			return "concat('" + value.Replace("'", "',\"'\",'") + "')";
		}

		#endregion
		
		#region Cell Methods

		private void DrawCell ()
		{
			string library = "";
			string cell = "";

			try
			{
				// The path is relative to CategoryNode, giving
				// SettingsGroups/SettingsGroup/Setting. A null CategoryNode or any failure leaves
				// library and cell empty, and so does a non-Cell type.
				string xpath = "./SettingsGroups/SettingsGroup [@name='" + ItemSettingsGroup + "']";
				xpath = xpath + "/Setting [@name='" + ItemSettingsName + "']";

				XmlNode setting_node = CategoryNode.SelectSingleNode(xpath);
				string type = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "type");
				if (type == "Cell")
				{
					library = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "library");
					cell = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "cellname");
				}
			}
			catch
			{
			}

			// Builds the ShowCell payload: panImage's window handle plus the library and cell
			// names, sent after the "ShowCell:" prefix.
			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml("<ShowCell><Handle/><Library/><Cell/></ShowCell>");
			xml_doc.SelectSingleNode("//Handle").InnerText = this.panImage.Handle.ToString();
			xml_doc.SelectSingleNode("//Library").InnerText = library;
			xml_doc.SelectSingleNode("//Cell").InnerText = cell;
			panImage.Hide();
			App.SendMessage("ShowCell:" + xml_doc.OuterXml);
			App.SendMessage("SetFocus:" + this.Handle);
		}

		private void cboSettingsName_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Updated before DrawCell, which reads this field to build its path.
			ItemSettingsName = cboSettingsName.Text;
			DrawCell ();
		}

		#endregion
	}
}
