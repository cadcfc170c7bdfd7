/*
 * Shows sheet-border symbology (level, color, style, weight) in three tabbed grids, one for each
 * group: PELTELIN, Site and Project. Load builds a DataSet with one string table per group and
 * fills it from the SheetBoundaries node of App.SettingsMetaData. It then binds each grid to a
 * DataView, and only the Project grid is editable, and only when a project root was found. Save
 * writes the Site rows to a settings file in the assembly folder and the Project rows to one under
 * the project root, each time replacing the existing nodes for that group. AddNew receives
 * comma-separated values from outside and adds a row to the Project table, but only while that tab
 * is selected and enabled.
 */
using System;
using System.Data;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Xml;
using BRIVABEX.Controls;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
	/// <summary>
	/// ViewBorderDefDialog provides a UI for user to view and edit the symbology that identifies sheet borders.
	/// </summary>
	internal class ViewBorderDefDialog : System.Windows.Forms.Form
	{
		private		Application		App															= null;		//Everybody needs to know about App;
		/// <summary>
		/// Holds the tables "peltelin", "site" and "project", all with the same four string
		/// columns. It stays null until Load runs.
		/// </summary>
		private		DataSet			ds															= null;		//The source of data for the DataGrids;

		/// <summary>
		/// Indexed by tab position: 0 PELTELIN, 1 Site, 2 Project. Only the Project entry is ever
		/// set true, so only that tab accepts new rows from AddNew and enables the match button.
		/// </summary>
		private		bool[]			AddNewButtonEnabled											= new bool[] {false, false, true};
		/// <summary>
		/// An empty value means no project root was found, and btnSave_Click then skips the project
		/// file.
		/// </summary>
		private		string			ProjectRoot													= "";

		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TabPage tabPELTELIN;
		private System.Windows.Forms.TabPage tabSite;
		private System.Windows.Forms.DataGrid dataGridSite;
		private System.Windows.Forms.DataGrid dataGridPELTELIN;
		private System.Windows.Forms.TabPage tabProject;
		private System.Windows.Forms.DataGrid dataGridProject;
		private System.Windows.Forms.LinkLabel linkLabelHelp;
		private System.Windows.Forms.Button btnMatchSettings;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Only keeps app here. The DataSet and the grid bindings are built later, in Load.
		/// </summary>
		internal ViewBorderDefDialog(BRIVABEX.Application app)
		{
			//
			// Required for Windows Form Designer support
			//
			this.App	= app;
			InitializeComponent();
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ViewBorderDefDialog));
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPELTELIN = new System.Windows.Forms.TabPage();
			this.dataGridPELTELIN = new System.Windows.Forms.DataGrid();
			this.tabSite = new System.Windows.Forms.TabPage();
			this.dataGridSite = new System.Windows.Forms.DataGrid();
			this.tabProject = new System.Windows.Forms.TabPage();
			this.dataGridProject = new System.Windows.Forms.DataGrid();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.linkLabelHelp = new System.Windows.Forms.LinkLabel();
			this.btnMatchSettings = new System.Windows.Forms.Button();
			this.tabControl1.SuspendLayout();
			this.tabPELTELIN.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dataGridPELTELIN)).BeginInit();
			this.tabSite.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dataGridSite)).BeginInit();
			this.tabProject.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dataGridProject)).BeginInit();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.tabControl1.Controls.Add(this.tabPELTELIN);
			this.tabControl1.Controls.Add(this.tabSite);
			this.tabControl1.Controls.Add(this.tabProject);
			this.tabControl1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tabControl1.HotTrack = true;
			this.tabControl1.Location = new System.Drawing.Point(8, 14);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.ShowToolTips = true;
			this.tabControl1.Size = new System.Drawing.Size(512, 202);
			this.tabControl1.TabIndex = 0;
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tabPELTELIN
			// 
			this.tabPELTELIN.Controls.Add(this.dataGridPELTELIN);
			this.tabPELTELIN.Location = new System.Drawing.Point(4, 26);
			this.tabPELTELIN.Name = "tabPELTELIN";
			this.tabPELTELIN.Size = new System.Drawing.Size(504, 172);
			this.tabPELTELIN.TabIndex = 0;
			this.tabPELTELIN.Text = "PELTELIN";
			this.tabPELTELIN.ToolTipText = "View the PELTELIN symbology used to identify sheet borders.";
			// 
			// dataGridPELTELIN
			// 
			this.dataGridPELTELIN.DataMember = "";
			this.dataGridPELTELIN.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGridPELTELIN.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridPELTELIN.Location = new System.Drawing.Point(0, 0);
			this.dataGridPELTELIN.Name = "dataGridPELTELIN";
			this.dataGridPELTELIN.Size = new System.Drawing.Size(504, 172);
			this.dataGridPELTELIN.TabIndex = 0;
			this.dataGridPELTELIN.CaptionText = "[Read-Only]";
			// 
			// tabSite
			// 
			this.tabSite.Controls.Add(this.dataGridSite);
			this.tabSite.Location = new System.Drawing.Point(4, 26);
			this.tabSite.Name = "tabSite";
			this.tabSite.Size = new System.Drawing.Size(504, 172);
			this.tabSite.TabIndex = 1;
			this.tabSite.Text = "Site";
			this.tabSite.ToolTipText = "View and edit the custom symbology used to identify sheet borders.";
			// 
			// dataGridSite
			// 
			this.dataGridSite.DataMember = "";
			this.dataGridSite.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGridSite.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridSite.Location = new System.Drawing.Point(0, 0);
			this.dataGridSite.Name = "dataGridSite";
			this.dataGridSite.Size = new System.Drawing.Size(504, 172);
			this.dataGridSite.TabIndex = 0;
			this.dataGridSite.CaptionText = "[Read-Only]";
			// 
			// tabProject
			// 
			this.tabProject.Controls.Add(this.dataGridProject);
			this.tabProject.Location = new System.Drawing.Point(4, 26);
			this.tabProject.Name = "tabProject";
			this.tabProject.Size = new System.Drawing.Size(504, 172);
			this.tabProject.TabIndex = 2;
			this.tabProject.Text = "Project";
			this.tabProject.ToolTipText = "View and edit the custom symbology used to identify sheet borders.  (In current " +
				"project ONLY.)";
			// 
			// dataGridProject
			// 
			this.dataGridProject.DataMember = "";
			this.dataGridProject.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGridProject.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridProject.Location = new System.Drawing.Point(0, 0);
			this.dataGridProject.Name = "dataGridProject";
			this.dataGridProject.Size = new System.Drawing.Size(504, 172);
			this.dataGridProject.TabIndex = 0;
			// 
			// btnSave
			// 
			this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnSave.Location = new System.Drawing.Point(320, 228);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(96, 24);
			this.btnSave.TabIndex = 4;
			this.btnSave.Text = "&Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btnCancel.Location = new System.Drawing.Point(424, 228);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(96, 24);
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// linkLabelHelp
			// 
			this.linkLabelHelp.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.linkLabelHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.linkLabelHelp.Location = new System.Drawing.Point(470, 14);
			this.linkLabelHelp.Name = "linkLabelHelp";
			this.linkLabelHelp.Size = new System.Drawing.Size(47, 21);
			this.linkLabelHelp.TabIndex = 6;
			this.linkLabelHelp.TabStop = true;
			this.linkLabelHelp.Text = "Help";
			this.linkLabelHelp.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabelHelp_LinkClicked);
			// 
			// btnMatchSettings
			// 
			this.btnMatchSettings.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.btnMatchSettings.Location = new System.Drawing.Point(8, 228);
			this.btnMatchSettings.Name = "btnMatchSettings";
			this.btnMatchSettings.Size = new System.Drawing.Size(248, 24);
			this.btnMatchSettings.TabIndex = 7;
			this.btnMatchSettings.Text = "Add New - Select Existing Sheet Border";
			this.btnMatchSettings.Click += new System.EventHandler(this.btnMatchSettings_Click);
			// 
			// ViewBorderDefDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(528, 262);
			this.Controls.Add(this.btnMatchSettings);
			this.Controls.Add(this.linkLabelHelp);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.tabControl1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(-1000, -1000);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(360, 248);
			this.Name = "ViewBorderDefDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Border Definitions";
			this.Load += new System.EventHandler(this.ViewBorderDefDialog_Load);
			this.Closed += new System.EventHandler(this.ViewBorderDefDialog_Closed);
			this.Activated += new System.EventHandler(this.ViewBorderDefDialog_Activated);
			this.tabControl1.ResumeLayout(false);
			this.tabPELTELIN.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dataGridPELTELIN)).EndInit();
			this.tabSite.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dataGridSite)).EndInit();
			this.tabProject.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dataGridProject)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Closes without writing anything. Edits exist only in ds, so they are dropped.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
					this.Close();
		}

		private void ViewBorderDefDialog_Load(object sender, System.EventArgs e)
		{
			string						docfilepath		= "";

			App.SheetInfo.SetProjectPaths();
			// Disabled here because the PELTELIN tab is selected on load. It is re-enabled only
			// when SelectedIndexChanged lands on a tab whose AddNewButtonEnabled entry is true.
			btnMatchSettings.Enabled						= false;

			// The tables must exist before LoadBoundaryDefinitions, because it looks each one up
			// by its group_id.
			ds											= new DataSet("BorderDefs");
			AddTableToSource("peltelin");
			AddTableToSource("site");
			AddTableToSource("project");

			LoadBoundaryDefinitions(	App.SettingsMetaData,
										"//SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries"
										);
			
			docfilepath = App.SendMessage("GetCurrentDesignFilePath");
			ProjectRoot	= App.SheetInfo.GetProjectRoot(docfilepath);
			
			// A returned root equal to the design file path is treated as "no project root". The
			// Project grid is then disabled and AddNew ignores that tab.
			if(ProjectRoot == docfilepath)
			{
				ProjectRoot								= "";
				dataGridProject.CaptionText				= "[Read-Only] Unable to find Project Root";
				dataGridProject.Enabled					= false;
				AddNewButtonEnabled[2]					= false;
			}
			else
			{
				dataGridProject.CaptionText				= "";
				dataGridProject.Enabled					= true;
				AddNewButtonEnabled[2]					= true;
			}
				

			SetDataView("peltelin");
			SetDataView("site");
			SetDataView("project");
		}
		
		/// <summary>
		/// Every table gets the same schema, so one row layout serves LoadBoundaryDefinition,
		/// AddNew and SaveBoundaryDefinitions.
		/// </summary>
		private void AddTableToSource(string name)
		{
			DataTable dt				= new DataTable(name);		// Create a DataTable.;
			
			AddNewDataColumn(dt, "Color", "System.String");			// Define a new column and add it to ColumnCollection object in a DataTable.;
			AddNewDataColumn(dt, "Level", "System.String");
			AddNewDataColumn(dt, "Style", "System.String");
			AddNewDataColumn(dt, "Weight", "System.String");
			ds.Tables.Add(dt);											// Add the DataTable object to the DataSet. ;
		
		}

		private void AddNewDataColumn(DataTable dt, string name, string datatype)
		{
			DataColumn column			= new DataColumn();

			// Resolves the name to a runtime type. All four columns use System.String, so numeric
			// values such as weights are kept and saved as text.
			column.DataType				= System.Type.GetType(datatype);
			column.ColumnName			= name;
			column.AutoIncrement		= false; 
			column.ReadOnly				= false;
			column.Unique				= false;
			dt.Columns.Add(column);			
		}

		private void LoadBoundaryDefinitions(XmlDocument settings_doc, string boundaries_xpath)
		{
			XmlNode		sheet_boundaries;
			string		group_id_val;
			string		color_val;
			string		level_val;
			string		style_val;
			string		weight_val;

			// The nodes are read from App.SettingsMetaData, not from the settings files that
			// btnSave_Click writes.
			sheet_boundaries				= settings_doc.SelectSingleNode(boundaries_xpath);

			// Each child's group_id is used directly as a table name. It must be "peltelin",
			// "site" or "project", or the lookup in LoadBoundaryDefinition finds no table.
			foreach(XmlNode item_node in sheet_boundaries.ChildNodes)
			{
				group_id_val				= XmlHelper.GetAttributeValue(item_node, "group_id");
				color_val					= XmlHelper.GetAttributeValue(item_node, "color");
				level_val					= XmlHelper.GetAttributeValue(item_node, "level");
				style_val					= XmlHelper.GetAttributeValue(item_node, "style");
				weight_val					= XmlHelper.GetAttributeValue(item_node, "weight");

				LoadBoundaryDefinition(group_id_val,
										color_val, 
										level_val, 
										style_val, 
										weight_val
										);
			}

		}

		private void LoadBoundaryDefinition(		string table_name,
													string color_val,
													string level_val,
													string style_val,
													string weight_val
													)
		{
			DataRow					dr;
	
			// ds.Tables[table_name] returns null for a name not in the DataSet, so the group_id
			// must match one of the three table names exactly.
			dr						= ds.Tables[table_name].NewRow(); 
			dr["Color"]				= color_val;
			dr["Level"]				= level_val;
			dr["Style"]				= style_val;
			dr["Weight"]			= weight_val;
			ds.Tables[table_name].Rows.Add(dr);	
		}

		private void SetDataView(string layering_classname)
		{
			DataGrid					grid					= null;
			DataGridTableStyle			dgts;
			DataGridTextBoxColumn		col;

			bool						canNew					= false;
			bool						canDelete				= false;
			bool						isReadOnly				= true;

			// Each name is checked separately. A name that matches none leaves grid null.
			if(layering_classname.CompareTo("peltelin") == 0)
			{
				grid						= dataGridPELTELIN;
				canNew						= false;
				canDelete					= false;
				isReadOnly					= true;
			}

			if(layering_classname.CompareTo("site") == 0)
			{
				grid						= dataGridSite;
				canNew						= false;
				canDelete					= false;
				isReadOnly					= true;
			}

			if(layering_classname.CompareTo("project") == 0)
			{
				grid						= dataGridProject;
				canNew						= true;
				canDelete					= true;
				isReadOnly					= false;
			}


			// Only the project view allows adding and deleting rows. PELTELIN and Site are
			// display-only here.
			DataView dv					= new DataView(ds.Tables[layering_classname]);
			dv.AllowNew					= canNew;
			dv.AllowDelete				= canDelete;

			grid.DataSource				= dv;
			grid.ReadOnly				= isReadOnly;		

			dgts						= new DataGridTableStyle();
			// A DataGrid applies a table style only when its MappingName equals the bound list's
			// name, which for a DataView is the table name.
			dgts.MappingName			= layering_classname;
			dgts.RowHeadersVisible		= true;
			dgts.AllowSorting			= true;
			dgts.AlternatingBackColor	= Color.Azure;

			// The columns are added as Level, Color, Style, Weight. This display order differs
			// from the table's column order, which starts with Color.
			col							= new DataGridColoredTextBoxColumn(); 
			col.MappingName				= "Level"; 
			col.HeaderText				= "Level"; 
			col.Width					= 160;
			col.Alignment				= System.Windows.Forms.HorizontalAlignment.Left;
			col.ReadOnly				= isReadOnly;
			dgts.GridColumnStyles.Add(col);

			col							= new DataGridColoredTextBoxColumn(); 
			col.MappingName				= "Color";
			col.HeaderText				= "Color";
			col.Width					= 100;
			col.Alignment				= System.Windows.Forms.HorizontalAlignment.Left;
			col.ReadOnly				= isReadOnly;
			dgts.GridColumnStyles.Add(col);

			col							= new DataGridColoredTextBoxColumn(); 
			col.MappingName				= "Style";
			col.HeaderText				= "Style";
			col.Width					= 100;
			col.Alignment				= System.Windows.Forms.HorizontalAlignment.Left;
			col.ReadOnly				= isReadOnly;
			dgts.GridColumnStyles.Add(col);

			col							= new DataGridColoredTextBoxColumn(); 
			col.MappingName				= "Weight";
			col.HeaderText				= "Weight";
			col.Width					= 100;
			col.Alignment				= System.Windows.Forms.HorizontalAlignment.Left;
			col.ReadOnly				= isReadOnly;
			dgts.GridColumnStyles.Add(col);
			
			// Clearing first stops repeated calls from stacking several styles with the same
			// MappingName.
			grid.TableStyles.Clear();
			grid.TableStyles.Add(dgts);
			grid.Refresh();
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			string				docfilepath		= "";
			bool				project_saved	= true;

			try
			{
				// The Site rows are saved first, to the assembly folder. A missing file is first
				// created from the site template, so SaveBoundaryDefinitions has something to
				// load. This block's result and any exception are discarded, so they never change
				// project_saved.
				docfilepath						= App.AssemblyFolderPath + "\\SheetInfo_Settings.xml";

				if(!File.Exists(docfilepath))
				{
					XmlDocument x	= App.Settings.LoadSiteSettingsTemplate();
							    x.Save(docfilepath);
				}

				SaveBoundaryDefinitions(	docfilepath, 
											"site",
											"/SheetInfoSiteSettings/MergeSettings/SearchCriteria/SheetBoundaries"
											);
			
			}
			catch
			{}

			try
			{
				if(ProjectRoot != "")
				{
				
					docfilepath					= ProjectRoot + "\\SheetInfo_Settings.xml";

					if(!File.Exists(docfilepath))
					{
						XmlDocument x	= App.Settings.LoadProjectSettingsTemplate();
									x.Save(docfilepath);
					}

					// The project path is tried first. If that save returns false, the same file
					// is retried with the metadata path, and only the second result goes into
					// project_saved.
					if(!SaveBoundaryDefinitions(	docfilepath, 
													"project",
													"/SheetInfoProjectSettings/MergeSettings/SearchCriteria/SheetBoundaries"
													))
						project_saved = SaveBoundaryDefinitions(docfilepath,
												"project",
												"/SheetInfoSettingsMetaData/SearchCriteria/SheetBoundaries"
												);
				}
			}
			catch
			{
				project_saved = false;
			}

			//Load the new updated settings
			App.SheetInfo.SetProjectPaths();
			// On failure the dialog stays open, so the user's edits in the grids are kept.
			if(!project_saved)
			{
				MessageBox.Show(this, "The project border definitions could not be saved.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			this.Close();
		}

		private bool SaveBoundaryDefinitions(		string output_file_path,
													string layering_classname,
													string xpath
													)
		{
			XmlDocument					description_doc	= null;
			DataView					symbol_grid		= null;
			string						group_id_val	= "";
			string						color_val		= "";
			string						level_val		= "";
			string						style_val		= "";
			string						weight_val		= "";
			

			try
			{
				// A missing file counts as success, and nothing is written.
				if(!File.Exists(output_file_path))
					return true;

				description_doc					= new XmlDocument();
				description_doc.Load(output_file_path);

				XmlNode	sheet_boundaries		=	description_doc.SelectSingleNode(xpath);
				
				XmlNode	item_node;

				//Need to remove the nodes with this group_id and context we are updating
				if(sheet_boundaries != null)
				{
					item_node			= sheet_boundaries.FirstChild;
				
					// Removing a node detaches it, so its NextSibling would no longer lead
					// anywhere. The walk therefore restarts from FirstChild after each removal.
					// For example, with children site, project, site and class "site": the first
					// site node is removed, the walk restarts at project, moves on to the second
					// site node, removes it, restarts at project, and stops after it.
					while(item_node != null)
					{
						group_id_val	= XmlHelper.GetAttributeValue(item_node, "group_id");
					
						if(group_id_val.CompareTo(layering_classname) == 0 )
						{
							item_node.ParentNode.RemoveChild(item_node);
							item_node	= sheet_boundaries.FirstChild;
						}
						else
							item_node	= item_node.NextSibling;
					}
				}

				// Only "site" and "project" map to a grid. For any other name symbol_grid stays
				// null, the loop below throws, and the catch returns false.
				if(layering_classname.CompareTo("site") == 0)
				{
					symbol_grid			= (DataView)dataGridSite.DataSource;
				}

				if(layering_classname.CompareTo("project") == 0)
				{
					symbol_grid			= (DataView)dataGridProject.DataSource;
				}

				// With the default row state filter, a DataView lists only current rows, so rows
				// deleted in the grid are not written back.
				for(int row = 0; row < symbol_grid.Count; row++)
				{
					group_id_val		= layering_classname;
					color_val			= symbol_grid[row].Row["Color"].ToString().Trim();
					level_val			= symbol_grid[row].Row["Level"].ToString().Trim();
					style_val			= symbol_grid[row].Row["Style"].ToString().Trim();
					weight_val			= symbol_grid[row].Row["Weight"].ToString().Trim();

					// A failure here, for example when the xpath matched no node, falls through to
					// the catch and returns false. That false is what triggers the fallback path
					// in btnSave_Click.
					item_node			= XmlHelper.CreateChildNode( sheet_boundaries,
																							"SheetBoundary"	);
					XmlHelper.AppendAttribute(	item_node, 
												"level",
												level_val	);

					XmlHelper.AppendAttribute(	item_node, 
												"color",
												color_val	);

					XmlHelper.AppendAttribute(	item_node, 
												"style",
												style_val	);
					
					XmlHelper.AppendAttribute(	item_node, 
												"weight",
												weight_val	);

					XmlHelper.AppendAttribute(	item_node, 
												"group_id",
												layering_classname	);

				}
				description_doc.Save(output_file_path);
				return true;

			}
			catch
			{
				return false;
			}
			
		}
		
		private void linkLabelHelp_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// App.HelpForm holds a single shared help window. Closing the old one before replacing
			// it keeps only one open at a time.
			if(App.HelpForm != null)
				App.HelpForm.Close();

			App.HelpForm	= new HelpDialog(	App,
					"BRIVABEX.Embedded_Documents.Border_Definitions_Dialog_Help.rtf",
					"Border Definition Dialog Instructions"
					);
			App.HelpForm.Show();
		}

		private void btnMatchSettings_Click(object sender, System.EventArgs e)
		{
			// Does not add a row itself. Rows arrive only through AddNew.
			App.SendMessage("GetUserSheetSymbology");
		}

		internal void AddNew(string column_values_list)
		{
			string				tabname				= "";
			string				level				= "0";
			string				color				= "0";
			string				style				= "0";
			string				weight				= "0";

			string[]			column_values;

			// Rejects the PELTELIN and Site tabs, whose entries are always false. It also rejects
			// Project when Load found no root.
			if(AddNewButtonEnabled[tabControl1.SelectedIndex] == false)
				return;

			if(tabControl1.SelectedIndex == 0)
				tabname									= "peltelin";
			if(tabControl1.SelectedIndex == 1)
				tabname									= "site";
			if(tabControl1.SelectedIndex == 2)
				tabname									= "project";

			// The fields are read in the order level, color, style, weight. Missing or empty
			// fields keep their default "0". For example, "12,,3" gives level 12, color 0, style 3
			// and weight 0.
			column_values								= column_values_list.Split(',');		

			if(column_values.Length >= 1)
				if(column_values[0].Length > 0)
					level									= column_values[0];

			if(column_values.Length >= 2)
				if(column_values[1].Length > 0)
					color									= column_values[1];
				
			if(column_values.Length >= 3)
				if(column_values[2].Length > 0)
					style									= column_values[2];
				
			if(column_values.Length >= 4)
				if(column_values[3].Length > 0)
					weight									= column_values[3];

			// This is a separate view over the same table as the grid's view. After EndEdit the
			// row is part of the table and shows up in the grid as well.
			DataView dv									= new DataView(ds.Tables[tabname]);
			DataRowView newrow							= dv.AddNew();

			newrow.BeginEdit();
			newrow["Level"]								= level;
			newrow["Color"]								= color;
			newrow["Style"]								= style;
			newrow["Weight"]							= weight;
		
			newrow.EndEdit();
		}

		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Keeps the match button in step with AddNew, so it is enabled only on a tab that
			// AddNew will accept.
			if(AddNewButtonEnabled[tabControl1.SelectedIndex] == false)
			{
				btnMatchSettings.Enabled				= false;
			}
			else
			{
				btnMatchSettings.Enabled				= true;
			}
		}

		private void ViewBorderDefDialog_Closed(object sender, System.EventArgs e)
		{
			// Tells App that this child form has closed. Cancel, Save and the window's close box
			// all reach this handler.
			App.ChildFormClosed();
		}

		private void ViewBorderDefDialog_Activated(object sender, System.EventArgs e)
		{
			// Tells App each time this form becomes the active window.
			App.ChildFormActivated();
		}
	}
}
