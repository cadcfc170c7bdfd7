using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using System.Xml;
using System.Security.Permissions;

namespace APP.Landscape.Forms.ToolbarChildForms
{
	internal class CurrentItemSettingsForm : Form
	{
		// CLASS VARIABLES
		private bool BoundsChanged;
		private int WM_ENTERSIZEMOVE = 561;
		private int WM_EXITSIZEMOVE = 562;

		// FORM CONTROLS
		private System.Windows.Forms.Panel panDynamicFields;
		internal System.Windows.Forms.Button btnPlaceItem;
		private System.ComponentModel.Container components = null;

		// OBJECTS
		internal Application App;
		
		// XML DOCUMENTS
		internal XmlNode ProjectItemNode;
		internal XmlNode CurrentItemNode;
		internal XmlNode CurrentQuantityLabelNode;

		internal CurrentItemSettingsForm(Application app)
		{
			// Save app for use elsewhere
			App = app;

			// Load the form's design
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.panDynamicFields = new System.Windows.Forms.Panel();
			this.btnPlaceItem = new System.Windows.Forms.Button();

			this.SuspendLayout();

			this.panDynamicFields.Anchor = ((AnchorStyles)(AnchorStyles.Top|AnchorStyles.Bottom|AnchorStyles.Left|AnchorStyles.Right));
			this.panDynamicFields.AutoScroll = true;
			this.panDynamicFields.Location = new System.Drawing.Point(3, 3);
			this.panDynamicFields.Name = "panDynamicFields";
			this.panDynamicFields.Size = new System.Drawing.Size(455, 289);
			this.panDynamicFields.TabIndex = 0;

			this.btnPlaceItem.Anchor = ((AnchorStyles)(AnchorStyles.Bottom));
			this.btnPlaceItem.Location = new System.Drawing.Point(174, 297);
			this.btnPlaceItem.Name = "btnPlaceItem";
			this.btnPlaceItem.Size = new System.Drawing.Size(108, 32);
			this.btnPlaceItem.TabIndex = 1;
			this.btnPlaceItem.Text = "&Place Item";
			this.btnPlaceItem.Click += new System.EventHandler(this.btnPlaceItem_Click);

			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(464, 338);
			this.Controls.Add(this.btnPlaceItem);
			this.Controls.Add(this.panDynamicFields);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CurrentItemSettingsForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Current Item Settings";
			this.SizeChanged += new System.EventHandler(this.CurrentItemSettingsForm_SizeChanged);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.CurrentItemSettingsForm_Closing);
			this.Activated += new System.EventHandler(this.CurrentItemSettingsForm_Activated);
			this.Load += new System.EventHandler(this.CurrentItemSettingsForm_Load);

			this.ResumeLayout(false);
		}
		#endregion

		#region FORM PROPERTIES AND METHODS
		[PermissionSetAttribute(SecurityAction.Demand, Name="FullTrust")]
		protected override void WndProc(ref Message m)
		{
			// A drag or resize loop is starting, so the flag is cleared and only a size change
			// made during this loop counts.
			if (m.Msg == WM_ENTERSIZEMOVE) {BoundsChanged = false;}
			// At the end of the loop the child forms are repositioned only if the size changed; a
			// plain move leaves them where they are.
			if (m.Msg == WM_EXITSIZEMOVE && BoundsChanged) {App.MainForm.MoveChildForms();}
			base.WndProc (ref m);
		}

		private void CurrentItemSettingsForm_Load(object sender, System.EventArgs e)
		{
			// SET THIS AS A CHILD FORM OF MICROSTATION
			App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
			this.Text = "Current Item Settings";
		}

		private void CurrentItemSettingsForm_Activated(object sender, System.EventArgs e)
		{
		}

		private void CurrentItemSettingsForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// The close is cancelled and the form only hidden, so the same instance and its fields
			// can be shown again.
			App.MainForm.HideCurrentItemSettings();
			e.Cancel = true;
		}

		private void CurrentItemSettingsForm_SizeChanged(object sender, System.EventArgs e)
		{
			BoundsChanged = true;
		}
		#endregion

		internal void BuildItemEdit(XmlNode item_node)
		{
			// A title is kept even if the text was cleared.
			if (this.Text.Length <= 0) {this.Text = "Item Settings";}

			// Set the project item node in the document.
			ProjectItemNode = item_node;

			//CURRENT PROJECT ITEM NODE NEEDS TO BE DUPLICATED AND STORED ON FORM.
			XmlDocument new_xml = new XmlDocument();
			// The item is copied into a separate document so that editing the fields never alters
			// the project item node itself.
			new_xml.LoadXml(item_node.OuterXml);
			CurrentItemNode = new_xml.DocumentElement;

			// Build the item fields on the dynamic panel.
			BuildItemFields(true);

			// Move the child forms
			App.MainForm.MoveChildForms();
		}
		internal string GetAdhocValues()
		{
			// CREATE XML DOCUMENT TO HOLD THE ADHOCS
			XmlDocument adhoc_doc = new XmlDocument();
			adhoc_doc.LoadXml("<Adhocs></Adhocs>");

			// DETERMINE THE ID IF THIS ITEM
			string ref_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(CurrentItemNode, "ref_id");

			// ADD THE ITEM ID ADHOC
			XmlNode adhoc_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(adhoc_doc, "Adhoc");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "name", "PeltelinLandscape_Item_ID");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "type", "String");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "value", ref_id);

			// DETERMINE THE CATEGORY AND ITEM NAME OF THIS PROJECT ITEM
			XmlNode item_node = App.GlobalDocument.SelectSingleNode("//Item[@ref_id='" + ref_id + "']");
			string cat_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node.ParentNode.ParentNode, "name");

			// DETERMINE THE PLACEMENT OF THIS PROJECT ITEM
			string setting_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ProjectItemNode, "setting_name");

			// ADD THE ITEM PLACEMENT ADHOC
			XmlNode adhoc_node2 = BRIVABEX.Helpers.XmlHelper.CreateChildNode(adhoc_doc, "Adhoc");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node2, "name", "PeltelinLandscape_Placement");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node2, "type", "String");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node2, "value", setting_name);

			// FOR EACH CONTROL ON THE DYNAMIC PANEL, ADD AN ADHOC TO THE LIST OF ADHOCS
			foreach (System.Windows.Forms.Control ctrl in panDynamicFields.Controls) 
			{
				string type = ctrl.GetType().ToString();
				// Every control on the panel, labels included, must carry a Tag, because it is
				// read before the type is checked.
				string ctrl_name = ctrl.Tag.ToString();
				string value = "";

				// IF THIS IS A LABEL, IGNORE IT AS THERE ARE NO VALUES TO SET FOR IT.
				if (type != "System.Windows.Forms.Label")
				{
					// DETERMINE THE VALUE DEPENDING ON CONTROL TYPE
					if (type == "System.Windows.Forms.CheckBox")
					{
						// Checkbox values are stored as the strings TRUE and FALSE.
						value = ((System.Windows.Forms.CheckBox)ctrl).Checked ? "TRUE" : "FALSE";
					}
					else if (type == "System.Windows.Forms.ComboBox")
					{
						value = ctrl.Text;
					}
					else if (type == "System.Windows.Forms.TextBox")
					{
						value = ctrl.Text;
					}
					else {continue;}

					// CREATE AN ADHOC FOR THIS CONTROL'S VALUE
					XmlNode adhoc_node3 = BRIVABEX.Helpers.XmlHelper.CreateChildNode(adhoc_doc, "Adhoc");
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node3, "name", ctrl_name);
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node3, "type", "String");
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node3, "value", value);
				}				
			}

			// RETURN THE INNER XML OF THE ADHOCS 
			XmlNode main_node = adhoc_doc.SelectSingleNode("/Adhocs");
			// Only the Adhoc elements are returned, without the Adhocs root, e.g. two sibling
			// Adhoc elements for the ID and placement when the panel has no input controls.
			return main_node.InnerXml;
		}
		internal void PlaceItem()
		{
			// GET THE CATEGORY AND ITEM NAMES
			string item_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ProjectItemNode, "ref_id");
			// The category is the Item's grandparent, following the Category/Items/Item layout.
			XmlNode item_node = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + item_id + "']");
			string cat_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node.ParentNode.ParentNode, "name");
			string setting_group = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ProjectItemNode, "settings_group");
			string setting_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ProjectItemNode, "setting_name");

			// DETERMINE SETTINGS FOR THIS ITEM
			string path = "/LandscapeGlobalDocument/Categories/Category[@name='" + cat_name + "']";
			path += "/SettingsGroups/SettingsGroup[@name='" + setting_group + "']";
			path += "/Setting[@name='" + setting_name + "']";
			XmlNode setting_node = App.GlobalDocument.SelectSingleNode(path);
			string setting_type = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "type");
			// Upper-casing makes the type match case-insensitive; a type other than CELL, LINEAR
			// or PATTERN starts no tool.
			setting_type = setting_type.ToUpper();
			
			//DETERMINE THE TYPE OF TOOL TO PERFORM
			if (setting_type == "CELL") 
			{
				// DETERMINE THE SETTINGS TO USE
				string cell_lib = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "library");
				string cell_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "cellname");
			
				// SET THE TOOL SETTINGS
				App.MainForm.ToolSettings.SetPlaceCell(cell_lib, cell_name);

				// REFRESH THE TOOLBAR
				App.MainForm.RefreshToolbar();

				// HIDE CURRENT ITEM SETTINGSS
				App.MainForm.HideCurrentItemSettings();
				// SHOW THE TOOL SETTINGS
				App.MainForm.ShowToolSettings();
				// OPEN APPROPRIATE TOOL
				App.MainForm.ToolSettings.InitiateCommand("PLACE_CELL");
			}
			else if (setting_type == "LINEAR")
			{
				// DETERMINE THE SETTINGS TO USE
				string level = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "level");
				string color = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "color");
				string style = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "style");
				string weight = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "weight");

				// SET THE TOOL SETTINGS
				App.MainForm.ToolSettings.SetPlaceLinear(setting_group, setting_name);
				App.MainForm.ToolSettings.PlaceLinearCommand.SetActiveSymbology(level, color, style, weight);

				// OPEN THE PLACE LINEAR TOOL
				App.MainForm.ToolSettings.InitiateCommand("PLACE_LINEAR");
			}
			else if (setting_type == "PATTERN")
			{
				// CHECK THAT PLOTSCALE IS SET
				string id = App.SendMessage("ExpandConfigValue:PLOT_SCALE");
				id = id.Trim();
				// Without a plot scale the hatch tool is not started at all.
				if (id.Length <= 0) {System.Windows.Forms.MessageBox.Show("PLOT_SCALE not set.  Start PlotScale MDL.", "Peltelin.Landscape"); return;}

				// DETERMINE THE SETTINGS TO USE
				string cell_lib = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "library");
				string cell_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "cellname");

				string color = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "color");
				string style = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "style");
				string weight = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "weight");
         
				string angle1 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "angle1");
				string spacing1 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "spacing1");
				string angle2 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "angle2");
				string spacing2 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(setting_node, "spacing2");

				// SET THE TOOL SETTINGS
				App.MainForm.ToolSettings.SetCrossHatchShapeElement(setting_group, setting_name);
				App.MainForm.ToolSettings.CrossHatchShapeElementCommand.SetActiveSymbology(color, weight, style);
				App.MainForm.ToolSettings.CrossHatchShapeElementCommand.SetHatchDefinition(cell_lib, cell_name, angle1, spacing1, angle2, spacing2);

				// OPEN APPROPRIATE TOOL
				App.MainForm.ToolSettings.InitiateCommand("CROSS_HATCH_SHAPE_ELEMENT");
			}
		}

		private void BuildItemFields(bool allow_edit)
		{
			// GET THE CATEGORY OF THE ITEM
			string item_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(ProjectItemNode, "ref_id");
			string xpath = "//Item[@ref_id='" + item_id + "']";
			XmlNode item_node = App.GlobalDocument.SelectSingleNode(xpath);
			string cat_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node.ParentNode.ParentNode, "name");

			// BUILD THE FIELDS
			App.BuildMethods.BuildDynamicItemFields(panDynamicFields, CurrentItemNode, cat_name, allow_edit);


			// RESIZE THE FORM TO THIS PANEL SIZE
			string[] size;
			// The panel Tag is filled by BuildDynamicItemFields and must be "width,height" in
			// whole pixels, or int.Parse throws.
			string hold_size = panDynamicFields.Tag.ToString();
			size = hold_size.Split(new char[] {','});
			// The added terms are the title bar and border size, so the client area is the panel
			// plus margins, e.g. Tag "400,250" gives a 406 x 308 client area.
			this.Width = int.Parse(size[0]) + 6 + (this.Width - this.ClientSize.Width);
			// The extra 55 pixels leave room below the panel for the Place Item button.
			this.Height = int.Parse(size[1]) + 3 + (this.Height - this.ClientSize.Height) + 55;
		}

		#region CLASS EVENTS

		private void btnPlaceItem_Click(object sender, System.EventArgs e)
		{
			PlaceItem();
		}
		#endregion


	}
}
