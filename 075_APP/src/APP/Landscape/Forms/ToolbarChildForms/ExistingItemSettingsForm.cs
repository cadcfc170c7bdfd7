using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

namespace APP.Landscape.Forms.ToolbarChildForms
{
	/// <summary>
	/// The settings of an item already placed in the design file: the host's EditExistingAdhocs hands in the
	/// element's adhocs (an Adhocs node with element_id and item_id and one Adhoc a field); the form shows the item's
	/// category fields filled from them, and Update hands the edited adhocs back to the host with the element's id
	/// ("SetElementAdhocs:").
	/// </summary>
	internal class ExistingItemSettingsForm : Form
	{
		private bool BoundsChanged;
		private int WM_ENTERSIZEMOVE = 561;
		private int WM_EXITSIZEMOVE = 562;

		private System.Windows.Forms.Panel panDynamicFields;
		internal System.Windows.Forms.Button btnUpdateItem;
		private System.ComponentModel.Container components = null;

		internal Application App;

		// The element's adhocs as the host sent them, and the global item filled with their values.
		internal XmlDocument AdhocsDocument;
		internal XmlNode ExistingItemNode;

		internal ExistingItemSettingsForm(Application app)
		{
			App = app;
			InitializeComponent();
		}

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
			this.btnUpdateItem = new System.Windows.Forms.Button();

			this.SuspendLayout();

			this.panDynamicFields.Anchor = ((AnchorStyles)(AnchorStyles.Top|AnchorStyles.Bottom|AnchorStyles.Left|AnchorStyles.Right));
			this.panDynamicFields.AutoScroll = true;
			this.panDynamicFields.Location = new System.Drawing.Point(3, 3);
			this.panDynamicFields.Name = "panDynamicFields";
			this.panDynamicFields.Size = new System.Drawing.Size(455, 289);
			this.panDynamicFields.TabIndex = 0;

			this.btnUpdateItem.Anchor = ((AnchorStyles)(AnchorStyles.Bottom));
			this.btnUpdateItem.Location = new System.Drawing.Point(174, 297);
			this.btnUpdateItem.Name = "btnUpdateItem";
			this.btnUpdateItem.Size = new System.Drawing.Size(108, 32);
			this.btnUpdateItem.TabIndex = 1;
			this.btnUpdateItem.Text = "&Update Item";
			this.btnUpdateItem.Click += new System.EventHandler(this.btnUpdateItem_Click);

			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(464, 338);
			this.Controls.Add(this.btnUpdateItem);
			this.Controls.Add(this.panDynamicFields);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ExistingItemSettingsForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Existing Item Settings";
			this.SizeChanged += new System.EventHandler(this.ExistingItemSettingsForm_SizeChanged);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.ExistingItemSettingsForm_Closing);
			this.Load += new System.EventHandler(this.ExistingItemSettingsForm_Load);

			this.ResumeLayout(false);
		}
		#endregion

		protected override void WndProc(ref Message m)
		{
			if (m.Msg == WM_ENTERSIZEMOVE) {BoundsChanged = false;}
			if (m.Msg == WM_EXITSIZEMOVE && BoundsChanged) {App.MainForm.MoveChildForms();}
			base.WndProc (ref m);
		}

		private void ExistingItemSettingsForm_Load(object sender, System.EventArgs e)
		{
			// SET THIS AS A CHILD FORM OF MICROSTATION
			App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
		}

		private void ExistingItemSettingsForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Hidden, not closed, as the other child forms.
			App.MainForm.HideExistingItemSettings();
			e.Cancel = true;
		}

		private void ExistingItemSettingsForm_SizeChanged(object sender, System.EventArgs e)
		{
			BoundsChanged = true;
		}

		/// <summary>
		/// Fills the global item of the adhocs' item_id with the adhocs' values (as MatchExistingItem does) and builds
		/// its category's fields on the panel.
		/// </summary>
		internal void BuildItemFields(string adhocs_xml)
		{
			AdhocsDocument = new XmlDocument();
			AdhocsDocument.XmlResolver = null;
			AdhocsDocument.LoadXml(adhocs_xml);
			XmlNode adhocs_node = AdhocsDocument.SelectSingleNode("/Adhocs");
			string item_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(adhocs_node, "item_id");

			XmlNode reference_item_node = App.GlobalDocument.SelectSingleNode("//Item[@ref_id='" + item_id + "']");
			XmlNode item_node = reference_item_node.Clone();
			string category_title = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(reference_item_node.ParentNode.ParentNode, "name");
			foreach (XmlNode field_node in App.BuildMethods.SelectFieldNodes(category_title))
			{
				string field_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(field_node, "name");
				string field_adhoc = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(field_node, "adhoc_name");
				XmlNode adhoc_node = AdhocsDocument.SelectSingleNode("//Adhoc[@name='" + field_adhoc + "']");
				string field_value = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(adhoc_node, "value");
				BRIVABEX.Helpers.XmlHelper.SetAttributeValue(item_node, "./Fields/Field[@name='" + field_name + "']", "value", field_value);
			}
			ExistingItemNode = item_node;

			App.BuildMethods.BuildDynamicItemFields(panDynamicFields, ExistingItemNode, category_title, true);

			// Sized to the panel as CurrentItemSettingsForm is ("width,height" in the panel's Tag).
			string[] size = panDynamicFields.Tag.ToString().Split(new char[] {','});
			this.Width = int.Parse(size[0]) + 6 + (this.Width - this.ClientSize.Width);
			this.Height = int.Parse(size[1]) + 3 + (this.Height - this.ClientSize.Height) + 55;
			App.MainForm.MoveChildForms();
		}

		/// <summary>
		/// The element's adhocs with each field's adhoc set to its control's value (controls are tagged with the
		/// field's adhoc name by BuildDynamicItemFields).
		/// </summary>
		internal string GetAdhocValues()
		{
			XmlDocument doc = (XmlDocument)AdhocsDocument.Clone();
			foreach (Control ctrl in panDynamicFields.Controls)
			{
				if (ctrl is Label || ctrl.Tag == null) continue;
				string value;
				if (ctrl is CheckBox) value = ((CheckBox)ctrl).Checked ? "TRUE" : "FALSE";
				else if (ctrl is ComboBox || ctrl is TextBox) value = ctrl.Text;
				else continue;
				string name = ctrl.Tag.ToString();
				XmlNode adhoc_node = doc.SelectSingleNode("/Adhocs/Adhoc[@name='" + name + "']");
				if (adhoc_node == null)
				{
					adhoc_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(doc, "Adhoc");
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "name", name);
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "type", "String");
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "value", value);
				}
				else
				{
					BRIVABEX.Helpers.XmlHelper.SetAttributeValue(adhoc_node, "value", value);
				}
			}
			return doc.SelectSingleNode("/Adhocs").OuterXml;
		}

		private void btnUpdateItem_Click(object sender, System.EventArgs e)
		{
			string answer = App.SendMessage("SetElementAdhocs:" + GetAdhocValues());
			if (answer != "" && answer != "SUCCESS") { App.ShowMessageBox(answer); return; }
			App.MainForm.HideExistingItemSettings();
		}
	}
}
