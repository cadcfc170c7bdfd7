/*
 * Dialog that lets a user pick a pay item from one configured category and place its tagged cell.
 * On first activation it fills the pay item list from App.Settings. Choosing an item runs
 * BuildInterface, which adds a drop-down or text box row into panControls for each control node
 * and records each row in PayItemControls. Rows form a cascade: changing a row stores its value
 * and refreshes every later row, whose options or enabled state depend on filters over earlier
 * values. SetPayItemTagInfo then rebuilds the tag string, and the place buttons send a
 * PlaceCellSingle XML message through App.SendMessage.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace APP.Signals.Forms
{
	internal class PlaceNew : System.Windows.Forms.Form
	{
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Button btnPlaceCell;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Panel panControls;
		private System.Windows.Forms.ComboBox cboPayItems;
		private System.Windows.Forms.ImageList imageList1;
		private System.ComponentModel.IContainer components;

		private Application App;
		/// <summary>
		/// Guards PlaceNew_Activated so the lists are loaded on the first activation only and not
		/// on every refocus.
		/// </summary>
		private bool FormInitialized = false;
		/// <summary>
		/// Index into App.Settings categories; stays -1 until a constructor sets it, and
		/// LoadPayItemsList shows "No category" when no node matches.
		/// </summary>
		private int CategoryIndex = -1;
		private XmlNode CategoryNode = null;
		private int PayItemIndex = -1;
		private XmlNode PayItemNode = null;
		private string CategoryDisplay = "";
		private string CategoryLibrary = "";
		/// <summary>
		/// Pay item "tag" attribute; PayItemTagString starts from it and has each row's ControlID
		/// replaced by that row's value.
		/// </summary>
		private string PayItemTagID = "";
		/// <summary>
		/// Cell name for the main place button, taken from the pay item's tag_cell or from the last
		/// row whose chosen option has a tag_cell.
		/// </summary>
		private string PayItemTagCell = "";
		private string PayItemTagString = "";
		private string PayItemDisplay = "";
		private XmlNodeList PayItemControlNodes = null;
		/// <summary>
		/// One entry per built row, in build order; each row control's Tag holds its position here,
		/// and filters only look at entries before the row being refreshed.
		/// </summary>
		private ArrayList PayItemControls = null;
		private int ControlCount = 0;
		/// <summary>
		/// Vertical position for the next row in panControls; starts at 12 and grows by 28 per row
		/// built.
		/// </summary>
		private int CurrentY = 0;
		/// <summary>
		/// Tag id and tag value used to preselect a pay item and its drop-down values; both empty
		/// unless the second constructor was used.
		/// </summary>
		private string StartupPayItemTagId = "";
		private string StartupPayItemTagValue = "";
		/// <summary>
		/// Set while RefreshPayItemControls rewrites rows so that clearing a combo or text box does
		/// not re-enter the change handlers and start another refresh.
		/// </summary>
		private bool SuspendChangeEvents = false;

		#region New Instance

		/// <summary>
		/// Opens the dialog for a category with nothing preselected.
		/// </summary>
		internal PlaceNew(Application app, int category_index)
		{
			App = app;
			InitializeComponent();
			CategoryIndex = category_index;
		}

		/// <summary>
		/// Opens the dialog and, on first activation, preselects the pay item whose tag is
		/// payitem_tag_id, then fills its drop-downs from payitem_tag_value.
		/// </summary>
		internal PlaceNew(Application app, int category_index, string payitem_tag_id, string payitem_tag_value)
		{
			App = app;
			InitializeComponent();
			CategoryIndex = category_index;
			StartupPayItemTagId = payitem_tag_id;
			StartupPayItemTagValue = payitem_tag_value;
		}

		#endregion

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
		/// Static layout only; rows are added into panControls at runtime, and imageList1 supplies
		/// image 0 for the small buttons beside drop-down rows.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PlaceNew));
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.btnPlaceCell = new System.Windows.Forms.Button();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.cboPayItems = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.panControls = new System.Windows.Forms.Panel();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// groupBox2
			// 
			this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.groupBox2.Location = new System.Drawing.Point(-8, 228);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(508, 4);
			this.groupBox2.TabIndex = 58;
			this.groupBox2.TabStop = false;
			// 
			// btnPlaceCell
			// 
			this.btnPlaceCell.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnPlaceCell.Image = ((System.Drawing.Image)(resources.GetObject("btnPlaceCell.Image")));
			this.btnPlaceCell.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnPlaceCell.Location = new System.Drawing.Point(176, 240);
			this.btnPlaceCell.Name = "btnPlaceCell";
			this.btnPlaceCell.Size = new System.Drawing.Size(140, 23);
			this.btnPlaceCell.TabIndex = 2;
			this.btnPlaceCell.Text = "     Place Tagged Cell";
			this.btnPlaceCell.Click += new System.EventHandler(this.btnPlaceCell_Click);
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Location = new System.Drawing.Point(0, 40);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(504, 4);
			this.groupBox1.TabIndex = 55;
			this.groupBox1.TabStop = false;
			// 
			// cboPayItems
			// 
			this.cboPayItems.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cboPayItems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboPayItems.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.cboPayItems.Location = new System.Drawing.Point(68, 12);
			this.cboPayItems.MaxDropDownItems = 16;
			this.cboPayItems.Name = "cboPayItems";
			this.cboPayItems.Size = new System.Drawing.Size(388, 24);
			this.cboPayItems.TabIndex = 0;
			this.cboPayItems.SelectedIndexChanged += new System.EventHandler(this.cboPayItems_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(12, 18);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(60, 16);
			this.label1.TabIndex = 54;
			this.label1.Text = "Pay Item";
			// 
			// panControls
			// 
			this.panControls.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panControls.BackColor = System.Drawing.Color.Gainsboro;
			this.panControls.Location = new System.Drawing.Point(0, 44);
			this.panControls.Name = "panControls";
			this.panControls.Size = new System.Drawing.Size(500, 184);
			this.panControls.TabIndex = 1;
			// 
			// imageList1
			// 
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList1.Images.SetKeyName(0, "");
			// 
			// PlaceNew
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(492, 270);
			this.Controls.Add(this.panControls);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.btnPlaceCell);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.cboPayItems);
			this.Controls.Add(this.label1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(400, 120);
			this.Name = "PlaceNew";
			this.Text = "Title";
			this.Deactivate += new System.EventHandler(this.PlaceNew_Deactivate);
			this.Closed += new System.EventHandler(this.PlaceNew_Closed);
			this.Activated += new System.EventHandler(this.PlaceNew_Activated);
			this.ResumeLayout(false);

		}
		#endregion

		private void PlaceNew_Closed(object sender, System.EventArgs e)
		{
			// Tells the application the child form is gone.
			App.ChildFormClosed();
		}

		private void PlaceNew_Activated(object sender, System.EventArgs e)
		{
			// Everything below runs once; the controls are reset first so the list starts empty
			// with placing disabled.
			if (FormInitialized == false)
			{
				FormInitialized = true;
				cboPayItems.SelectedIndex = -1;
				cboPayItems.Text = "";
				cboPayItems.Items.Clear();
				panControls.Controls.Clear();
				btnPlaceCell.Enabled = false;

				PayItemControls = new ArrayList();
				// Must run before LoadStartupPayItem, which selects an index in the list filled
				// here.
				LoadPayItemsList();

				LoadStartupPayItem();
			}

			// Runs on every activation, not only the first.
			App.ChildFormActivated();
		}

		private void PlaceNew_Deactivate(object sender, System.EventArgs e)
		{
			// Setting TopMost on and then off raises the form to the top of the normal window
			// order without leaving it permanently topmost.
			TopMost = true;
			TopMost = false;
		}

		private void LoadPayItemsList()
		{
			CategoryNode = App.Settings.GetCategoryNode(CategoryIndex);
			if (CategoryNode == null)
			{
				this.Text = "No category";
				return;
			}

			// Window title becomes the category display text, plus the library in parentheses when
			// one is given.
			CategoryDisplay = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(CategoryNode, "display");
			CategoryDisplay = CategoryDisplay.Trim();
			this.Text = CategoryDisplay;

			CategoryLibrary = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(CategoryNode, "library");
			CategoryLibrary = CategoryLibrary.Trim();
			if (CategoryLibrary.Length > 0)
			{
				this.Text += " (" + CategoryLibrary + ")";
			}

			// Items are added in node order, so a combo index equals the node's position, which
			// BuildInterface and LoadStartupPayItem depend on.
			XmlNodeList NodeList = App.Settings.GetPayItemNodes(CategoryNode);
			if (NodeList == null) return;

			string StringMember = "";
			string StringTagID = "";

			foreach(XmlNode node in NodeList)
			{
				StringMember = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node, "display");
				StringMember = StringMember.Trim();

				StringTagID = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node, "tag");
				StringTagID = StringTagID.Trim();

				// The appended " (tag)" makes the text never empty, so every node gets a list
				// entry and indexes stay aligned with the nodes.
				StringMember = StringMember + " (" + StringTagID + ")";

				if (StringMember.Length > 0)
				{
					cboPayItems.Items.Add(StringMember);
				}
			}

			// A single pay item is selected automatically, which fires SelectedIndexChanged and
			// builds its rows at once.
			if (cboPayItems.Items.Count == 1)
			{
				cboPayItems.SelectedIndex =0;
			}
		}

		private void cboPayItems_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Any change of pay item, including a change back to no selection, rebuilds all rows
			// from scratch.
			BuildInterface();
		}

		/// <summary>
		/// Clears the previous item's rows and tag state, then builds one row per DROPDOWNLIST or
		/// TEXTBOX control node; node names are matched case-insensitively and other names are
		/// skipped.
		/// </summary>
		private void BuildInterface()
		{
			PayItemControls = new ArrayList();
			panControls.Controls.Clear();
			btnPlaceCell.Enabled = false;
			PayItemTagCell = "";
			PayItemTagString = "";
			PayItemDisplay = "";
			ControlCount = 0;
			CurrentY = 12;
			
			PayItemIndex = cboPayItems.SelectedIndex;
			// With no pay item selected the panel stays empty and placing stays disabled.
			if (PayItemIndex < 0) return;

			PayItemNode = App.Settings.GetPayItemNode(CategoryNode, PayItemIndex);
			if (PayItemNode == null) return;

			PayItemDisplay = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(PayItemNode, "display");

			PayItemControlNodes = App.Settings.GetPayItemControlNodes(PayItemNode);
			if (PayItemControlNodes == null) return;

			string ControlType = "";
			foreach(XmlNode node in PayItemControlNodes)
			{
				if (node != null)
				{
					ControlType = node.Name; 
					ControlType = ControlType.Trim();
					ControlType = ControlType.ToUpper();

					if (ControlType == "DROPDOWNLIST")
					{
						BuildDropDownList(node);
					}
					else if (ControlType == "TEXTBOX")
					{
						BuildTextBox(node);
					}
				}
			}

			// Refreshing from row 0 applies every filter and computes the initial tag string.
			RefreshPayItemControls(0);

			// Height follows the rows: for example three rows leave CurrentY at 12 + 3 × 28 = 96,
			// so the form becomes 224 pixels high.
			Size = new Size(this.Width, CurrentY + 128);
		}

		/// <summary>
		/// Adds a label, a drop-down and a hidden button for one control node; nodes without a
		/// ref_id are skipped, and no list entry is added if creating or adding the controls fails.
		/// </summary>
		private void BuildDropDownList(XmlNode control_node)
		{
			Label lbl = null;
			ComboBox cbo = null;
			Button btn = null;

			string BehavRefID = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(control_node, "ref_id");								
			BehavRefID = BehavRefID.Trim();
			if (BehavRefID.Length <= 0) return;

			try
			{
				cbo = new ComboBox();
				// The tag is the index this row's entry will get when it is added to
				// PayItemControls below, letting the handlers find it.
				cbo.Tag = PayItemControls.Count;
				cbo.Name = "cboControl" + ControlCount.ToString();
				cbo.Location = new Point(168, CurrentY);
				// Width is chosen so the right edge lines up with the pay item list: 68 + 388 −
				// 168 = 288.
				cbo.Size = new Size(cboPayItems.Location.X + cboPayItems.Size.Width - cbo.Location.X, 24);
				cbo.DropDownStyle = ComboBoxStyle.DropDownList;
				cbo.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
				cbo.MaxDropDownItems = 20;
				cbo.TabIndex = ControlCount;
				cbo.SelectedIndexChanged += new EventHandler(cboControl_SelectedIndexChanged);
				cbo.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right);

				string StringDisplay = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(control_node, "display");

				lbl = new Label();
				lbl.Location = new Point(30, CurrentY + 7);
				lbl.Name = "lblControl" + ControlCount.ToString();
				lbl.Size = new Size(140, 16);
				lbl.TabIndex = ControlCount;
				lbl.Text = StringDisplay;

				btn = new Button();
				btn.Name = "btnControl" + ControlCount.ToString();
				btn.Tag = PayItemControls.Count;
				btn.Location = new Point(cbo.Location.X + cbo.Width + 4, CurrentY);
				btn.Size = new Size(24, 23);
				btn.TabIndex = ControlCount;
				btn.Text = "";
				btn.ImageList = imageList1;
				btn.ImageIndex = 0;
				btn.ImageAlign = ContentAlignment.BottomRight;
				btn.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
				btn.Click += new EventHandler(btnControl_Click);
				// Shown only after an option with a notag_cell is chosen; its Tag then holds that
				// cell name.
				btn.Visible = false;
			}
			catch
			{
				return;
			}
			
			try
			{
				if ((cbo != null) && (lbl != null)) 
				{
					panControls.Controls.Add(cbo);
					panControls.Controls.Add(btn);
					panControls.Controls.Add(lbl);
				}
			}
			catch
			{
				return;
			}

			PayItemControlStruct ControlStruct = new PayItemControlStruct();
			ControlStruct.ControlID = BehavRefID;
			ControlStruct.ControlType = "DROPDOWNLIST";
			ControlStruct.ControlObject = cbo;
			ControlStruct.ControlButton = btn;
			ControlStruct.ControlValue = "";
			ControlStruct.ControlNode = control_node;
			ControlStruct.OptionsNode = null;
			ControlStruct.TagCell = "";

			PayItemControls.Add(ControlStruct);
			// ControlCount and PayItemControls.Count both grow only when a row succeeds, so names,
			// tab order and tags stay in step.
			ControlCount++;
			CurrentY += 28;
		}

		/// <summary>
		/// Adds a label and a text box for one control node, following the same rules as
		/// BuildDropDownList but with no side button.
		/// </summary>
		private void BuildTextBox(XmlNode control_node)
		{
			TextBox txt = null;
			Label lbl = null;

			string BehavRefID = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(control_node, "ref_id");								
			BehavRefID = BehavRefID.Trim();
			if (BehavRefID.Length <= 0) return;

			try
			{
				txt = new TextBox();
				txt.Name = "txtControl" + ControlCount.ToString();
				txt.Size = new Size(308, 20);
				txt.Location = new Point(168, CurrentY + 4);
				txt.TabIndex = ControlCount;
				txt.Tag = PayItemControls.Count;
				txt.Text = "";
				// The value is committed on Leave, so typing alone does not refresh later rows.
				txt.Leave += new EventHandler(txtControl_Leave);
				txt.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
					| System.Windows.Forms.AnchorStyles.Right);

				string StringDisplay = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(control_node, "display");

				lbl = new Label();
				lbl.Location = new Point(30, CurrentY + 7);
				lbl.Name = "lblControl" + ControlCount.ToString();
				lbl.Size = new Size(140, 16);
				lbl.TabIndex = ControlCount;
				lbl.Text = StringDisplay;
			}
			catch
			{
				return;
			}
			
			try
			{
				if ((txt != null) && (lbl != null)) 
				{
					panControls.Controls.Add(txt);
					panControls.Controls.Add(lbl);
				}
			}
			catch
			{
				return;
			}

			PayItemControlStruct ControlStruct = new PayItemControlStruct();
			ControlStruct.ControlID = BehavRefID;
			ControlStruct.ControlType = "TEXTBOX";
			ControlStruct.ControlObject = txt;
			ControlStruct.ControlButton = null;
			ControlStruct.ControlValue = "";
			ControlStruct.ControlNode = control_node;
			ControlStruct.OptionsNode = null;
			ControlStruct.TagCell = "";

			PayItemControls.Add(ControlStruct);
			ControlCount++;
			CurrentY += 28;
		}

		/// <summary>
		/// Refreshes rows from start_index to the end in order, so each row's filter sees the
		/// already refreshed values of earlier rows; a failing row is skipped and the tag info is
		/// always recomputed.
		/// </summary>
		private void RefreshPayItemControls(int start_index)
		{
			SuspendChangeEvents = true;

			try
			{
				int UpperBound = PayItemControls.Count - 1;
				for( int i = start_index ; i <= UpperBound ; i++ )
				{
					try
					{
						PayItemControlStruct ControlStruct = (PayItemControlStruct)PayItemControls[i];

						if (ControlStruct.ControlType == "DROPDOWNLIST")
						{
							RefreshDropDownList(i);
						}
						else if (ControlStruct.ControlType == "TEXTBOX")
						{
							RefreshTextBox(i);
						}
					}
					catch
					{
						continue;
					}
				}
			}
			catch
			{
			}

			SetPayItemTagInfo();

			SuspendChangeEvents = false;
		}

		/// <summary>
		/// Clears one drop-down and refills it from the first Options child whose filter passes
		/// against the earlier rows; if none passes, the list stays empty and OptionsNode stays
		/// null.
		/// </summary>
		private void RefreshDropDownList(int index)
		{
			try
			{
				PayItemControlStruct ControlStruct = (PayItemControlStruct)PayItemControls[index];

				// reset control struct to initial values
				ControlStruct.OptionsNode = null;
				ControlStruct.ControlValue = "";
				// The cleared entry is written back to the list before the options search, so a
				// row with no matching Options ends with no value.
				PayItemControls[index] = ControlStruct;

				// reset button control to initial values
				ControlStruct.ControlButton.Visible = false;
				ControlStruct.ControlButton.Tag = "";

				// reset combo box to initial values
				ComboBox combo = (ComboBox)ControlStruct.ControlObject;
				combo.SelectedIndex = -1;
				combo.Items.Clear();

				// build list of options that satisfy filter
				XmlNode OptionsControlNode = ControlStruct.ControlNode ;
				XmlNodeList OptionNodeList = OptionsControlNode.SelectNodes("./Options");
				if (OptionNodeList == null) return;
				foreach(XmlNode OptionsNode in OptionNodeList)
				{
					try
					{
						string OptionsFilter = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(OptionsNode, "filter");
						// Only rows before this one are passed, so a filter cannot depend on its
						// own row or on later rows.
						if (IsFilterTrue(OptionsFilter, index - 1))
						{
							// The chosen Options node is kept because the selection handler maps
							// combo indexes to its child nodes.
							ControlStruct.OptionsNode = OptionsNode;
							PayItemControls[index] = ControlStruct;

							XmlNodeList OptionNodes = OptionsNode.SelectNodes("./Option");							
							foreach( XmlNode OptionNode in OptionNodes )
							{
								string OptionDisplay = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(OptionNode, "display");
								combo.Items.Add(OptionDisplay);
							}

							// Only the first matching Options block is used; later ones are
							// ignored even if they also pass.
							break;
						}
					}
					catch
					{
						continue;
					}
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Clears one text box and enables it only when its own filter passes against earlier rows.
		/// </summary>
		private void RefreshTextBox(int index)
		{
			try
			{
				PayItemControlStruct ControlStruct = (PayItemControlStruct)PayItemControls[index];

				// reset control struct to initial values
				ControlStruct.OptionsNode = null;
				ControlStruct.ControlValue = "";
				PayItemControls[index] = ControlStruct;

				// reset textbox control to initial values
				TextBox text = (TextBox)ControlStruct.ControlObject;
				text.Text = "";

				// see if textbox is enabled
				XmlNode OptionsControlNode = ControlStruct.ControlNode;
				string OptionsFilter = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(OptionsControlNode, "filter");
				if (IsFilterTrue(OptionsFilter, index - 1))
				{
					text.Enabled = true;
				}
				else
				{
					text.Enabled = false;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Checks a filter such as "AB=1,2:CD=X": conditions split on ':' must all hold, and each
		/// holds when the named earlier row's value equals one of its comma-separated values. For
		/// example, with row AB holding "2" and CD holding "X", the filter above is true.
		/// </summary>
		private bool IsFilterTrue(string options_filter, int max_index)
		{
			bool ReturnValue = true;

			// read filter string and loop thru for each filter condition
			try
			{
				options_filter = options_filter.Trim();
				// An empty filter always passes, which is how unfiltered Options or text boxes are
				// always active.
				if (options_filter.Length <= 0) return true;

				string[] FilterArray = options_filter.Split(':');
				foreach(string filter_string in FilterArray)
				{
					try
					{
						bool FilterConditionTrue = false;
						int EqPos = filter_string.IndexOf("=");
						// Conditions with no '=', nothing before it, or nothing after it are
						// skipped and so do not make the filter fail.
						if (EqPos < 1) continue;
						if ((EqPos + 1) >= filter_string.Length) continue;
						
						// The id is upper-cased, so it matches only ControlIDs that are stored in
						// upper case.
						string FilterControlId = filter_string.Substring(0, EqPos).Trim().ToUpper();
						string FilterValue = filter_string.Substring(EqPos + 1, filter_string.Length - (EqPos + 1)).Trim();

						// Only rows 0 to max_index are searched; if no such row has the id, the
						// condition stays false and the filter fails.
						for( int index = 0 ; index <= max_index ; index++ )
						{
							try
							{
								PayItemControlStruct ControlStruct = (PayItemControlStruct)PayItemControls[index];
								if (FilterControlId == ControlStruct.ControlID)
								{
									string[] ValueArray = FilterValue.Split(',');
									foreach(string test_value in ValueArray)
									{
										string TestValue = test_value.Trim();
										if (TestValue == ControlStruct.ControlValue)
										{
											FilterConditionTrue = true;
											break;
										}
									}

									// break for index loop
									break;
								}
							}
							catch
							{
								continue;
							}
						}

						// if any filter condition is false end the filter loop
						if (FilterConditionTrue == false)
						{
							ReturnValue = false;
							break;
						}
					}
					catch
					{
						continue;
					}
				}
			}
			catch
			{
			}

			return ReturnValue;
		}

		/// <summary>
		/// Selects the startup pay item and then its drop-down values by taking, for each row, the
		/// characters of the tag value at the position where the row's ControlID appears in the tag
		/// id. For example, tag id "SIG-AB-CD" with tag value "SIG-12-34" gives row AB the value
		/// "12" and row CD the value "34".
		/// </summary>
		private void LoadStartupPayItem()
		{
			try
			{
				if (StartupPayItemTagId.Length <= 0) return;
				if (StartupPayItemTagValue.Length <= 0) return;

				XmlNode PayItemNode = App.Settings.GetPayItemNode(StartupPayItemTagId);
				if (PayItemNode == null) return;

				XmlNode ContainerNode = PayItemNode.ParentNode;
				if (ContainerNode == null) return;

				int PayItemNodeIndex = BRIVABEX.Helpers.XmlHelper.GetNodeIndex(PayItemNode);
				// The node's position among its siblings is used as the combo index, matching the
				// order in which LoadPayItemsList added items.
				if (PayItemNodeIndex < 0) return;

				// set pay item and rebuild user interface
				cboPayItems.SelectedIndex = PayItemNodeIndex;

				// set tags in controls, simulating control changed
				int UpperBound = PayItemControls.Count - 1;
				// Setting the pay item index above runs BuildInterface before this loop, so the
				// rows already exist; setting each row refreshes the later rows, so rows are
				// filled in order.
				for( int Index = 0 ; Index <= UpperBound ; Index++ )
				{
					try
					{
						PayItemControlStruct ControlStruct = (PayItemControlStruct)PayItemControls[Index];
						string ControlId = ControlStruct.ControlID;
						string ValueFromTag = "";

						int TagValuePos = StartupPayItemTagId.IndexOf(ControlId);
						if ((TagValuePos >= 0) && ((TagValuePos + ControlId.Length) <= StartupPayItemTagValue.Length))
						{
							ValueFromTag = StartupPayItemTagValue.Substring(TagValuePos, ControlId.Length);

							// find the option with the value from the tag
							string XPath = "./Option[@value='" + ValueFromTag + "']";
							XmlNode OptionNode = ControlStruct.OptionsNode.SelectSingleNode(XPath);
							// The first row whose value is not among its options stops the loop,
							// leaving that row and all later rows unset.
							if (OptionNode == null) break;
							int OptionNodeIndex = BRIVABEX.Helpers.XmlHelper.GetNodeIndex(OptionNode);
							if (OptionNodeIndex < 0) break;

							// this will set the control values using the index of the option item that
							// contains the value found in the tag
							ComboBox combobox = (ComboBox)ControlStruct.ControlObject;
							combobox.SelectedIndex = OptionNodeIndex;
						}
					}
					catch
					{
						break;
					}
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Rebuilds PayItemTagString by replacing each row's ControlID in the pay item tag with the
		/// row's value, then trimming spaces and dashes. For example, tag "SIG-AB-CD" with AB =
		/// "12" and CD empty gives "SIG-12-", trimmed to "SIG-12".
		/// </summary>
		private void SetPayItemTagInfo()
		{
			PayItemTagString = "";
			btnPlaceCell.Enabled = false;

			string PayItemTagId = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(PayItemNode, "tag");
			PayItemTagId = PayItemTagId.Trim();

			// This local variable shadows the field of the same name; the field is written through
			// this.
			string PayItemTagCell = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(PayItemNode, "tag_cell");
			PayItemTagCell = PayItemTagCell.Trim();
			if (PayItemTagCell.Length > 0)
			{
				btnPlaceCell.Enabled = true;
				this.PayItemTagCell = PayItemTagCell;
			}

			PayItemTagID = PayItemTagId;
			PayItemTagString = PayItemTagId;

			try
			{
				bool AllControlsValid = true;
				for(int Index = PayItemControls.Count - 1, Count = 0; Count <= Index; Count++)
				{
					try
					{
						PayItemControlStruct ControlStruct = (PayItemControlStruct)PayItemControls[Count];

						// Later rows override earlier ones, so the last row with a chosen tag_cell
						// decides which cell is placed.
						if (ControlStruct.TagCell.Length > 0)
						{
							this.PayItemTagCell = ControlStruct.TagCell;
							btnPlaceCell.Enabled = true;
						}

						// Any drop-down with no selection counts as incomplete; text boxes never
						// do.
						if ((ControlStruct.ControlObject is ComboBox) && (((ComboBox)ControlStruct.ControlObject).SelectedIndex == -1))
						{
							AllControlsValid = false;
						}

						string PayItemTagIdXX = ControlStruct.ControlID;
						string PayItemTagValueXX = ControlStruct.ControlValue;
						PayItemTagString = PayItemTagString.Replace(PayItemTagIdXX, PayItemTagValueXX);						
					}
					catch
					{
					}
				}

				PayItemTagString = PayItemTagString.Trim(new char[]{' ','-'});
				// The final enabled state of the place button depends only on whether every
				// drop-down has a selection.
				btnPlaceCell.Enabled = AllControlsValid;
			}
			catch
			{
			}
		}

		/// <summary>
		/// Handles a drop-down change from the user or from LoadStartupPayItem: it stores the
		/// chosen option's value and tag_cell, shows or hides the side button, then refreshes all
		/// later rows.
		/// </summary>
		private void cboControl_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (SuspendChangeEvents) return;

				int ControlIndex = -1;
				int ControlParentIndex = -1;
				PayItemControlStruct ControlStruct;
				
				ComboBox Combo = (ComboBox)sender;
				ControlIndex = Combo.SelectedIndex;
				ControlParentIndex = (int)Combo.Tag;
				if ((ControlParentIndex < 0) || (ControlParentIndex >= PayItemControls.Count)) return;				
				ControlStruct = (PayItemControlStruct)PayItemControls[ControlParentIndex];
				
				XmlNode OptionsNode = ControlStruct.OptionsNode;
				if (OptionsNode == null) return;
				// The combo index is used directly as a child index of the Options node, relying
				// on the combo items having been added from those children in order.
				if (ControlIndex >= OptionsNode.ChildNodes.Count) return;

				XmlNode OptionNode = OptionsNode.ChildNodes[ControlIndex];
				string OptionValue = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(OptionNode, "value");
				string OptionTagCell = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(OptionNode, "tag_cell");
				OptionTagCell = OptionTagCell.Trim();
				string OptionNoTagCell = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(OptionNode, "notag_cell");
				OptionNoTagCell = OptionNoTagCell.Trim();

				if (OptionNoTagCell.Length > 0)
				{
					ControlStruct.ControlButton.Visible = true;
					ControlStruct.ControlButton.Tag = OptionNoTagCell;
				}
				else
				{
					ControlStruct.ControlButton.Visible = false;
					ControlStruct.ControlButton.Tag = "";
				}

				ControlStruct.ControlValue = OptionValue;
				ControlStruct.TagCell = OptionTagCell;
				PayItemControls[ControlParentIndex] = ControlStruct;
				// Only later rows are refreshed, so this row keeps its new value while everything
				// after it is cleared and refiltered.
				RefreshPayItemControls(ControlParentIndex + 1);
			}
			catch
			{
			}
		}

		/// <summary>
		/// Commits a text box's trimmed text as the row value when focus leaves it, then refreshes
		/// later rows like a drop-down change.
		/// </summary>
		private void txtControl_Leave(object sender, System.EventArgs e)
		{
			try
			{
				if (SuspendChangeEvents) return;

				int ControlIndex = -1;
				PayItemControlStruct ControlStruct;
				
				TextBox Text = (TextBox)sender;
				ControlIndex = (int)Text.Tag;
				if ((ControlIndex < 0) || (ControlIndex >= PayItemControls.Count)) return;				
				ControlStruct = (PayItemControlStruct)PayItemControls[ControlIndex];	
				ControlStruct.ControlValue = Text.Text.Trim();
				PayItemControls[ControlIndex] = ControlStruct;
				RefreshPayItemControls(ControlIndex + 1);
			}
			catch
			{
			}
		}

		/// <summary>
		/// Places the cell named in the side button's Tag from the category library, at scale 1 and
		/// rotation 0, without any pay item adhocs.
		/// </summary>
		private void btnControl_Click(object sender, System.EventArgs e)
		{
			string CellName = ((Button)sender).Tag.ToString();
			CellName = CellName.Trim();
			if (CellName.Length <= 0) return;

			XmlDocument Doc = new XmlDocument();
			Doc.LoadXml("<PlaceCellSingle />");
			XmlNode Node = null;
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellLibrary");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, CategoryLibrary);
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellName");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, CellName);
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellScale");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, "1");
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellRotation");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, "0");

			string OuterXml = Doc.OuterXml;
			string ErrMsg = App.SendMessage("StartCommand_PlaceCellSingle:" + OuterXml);
			// A non-empty reply is treated as an error: it is shown to the user, and then the
			// default command is started.
			if (ErrMsg.Length > 0)
			{
				App.ShowMessageBox(ErrMsg);

				// acknowledged error message, reset application
				App.SendMessage("StartDefaultCommand");
			}

			this.Invalidate();
			this.Refresh();
		}

		/// <summary>
		/// Places PayItemTagCell from the category library and attaches adhocs for pay item id,
		/// description, unit and quantity, so it relies on SetPayItemTagInfo having run for the
		/// current selections.
		/// </summary>
		private void btnPlaceCell_Click(object sender, System.EventArgs e)
		{
			// create xml to call place cell object
			XmlDocument Doc = new XmlDocument();
			Doc.LoadXml("<PlaceCellSingle />");
			XmlNode Node = null;
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellLibrary");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, CategoryLibrary);
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellName");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, PayItemTagCell);
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellScale");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, "1");
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "CellRotation");
			BRIVABEX.Helpers.XmlHelper.SetInnerText(Node, "0");

			// create adhocs list for pay item id, description, unit and quantity
			XmlNode AdhocsNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(Doc, "Adhocs");
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(AdhocsNode, "PayItemID");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "name", "PeltelinPayItemID");
			// Value pairs the raw tag with the filled-in tag, for example "SIG-AB-CD=SIG-12-34".
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "value", PayItemTagID + "=" + PayItemTagString);
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(AdhocsNode, "Description");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "name", PayItemTagString);
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "value", PayItemDisplay);
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(AdhocsNode, "Unit");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "name", PayItemTagString);
			// Unit and quantity are fixed: one each per placed cell.
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "value", "EA");
			Node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(AdhocsNode, "Quantity");
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "name", PayItemTagString);
			BRIVABEX.Helpers.XmlHelper.AppendAttribute(Node, "value", "1");

			// send message to dispatch object
			string OuterXml = Doc.OuterXml;
			string ErrMsg = App.SendMessage("StartCommand_PlaceCellSingle:" + OuterXml);
			if (ErrMsg.Length > 0)
			{
				App.ShowMessageBox(ErrMsg);

				// acknowledged error message, reset application
				App.SendMessage("StartDefaultCommand");
			}

			this.Invalidate();
			this.Refresh();
		}

	}
}
