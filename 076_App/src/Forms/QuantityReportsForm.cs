/*
 * Shows a dialog listing report definitions and keeps the caller's choice of report, template and
 * database path. Each listed definition is an .xml file in the configured reports folder that has
 * a matching .xlsx template. The report list and the database-path MRU list are loaded once, on
 * the form's first activation. OK or a double-click checks the choice, copies it into the
 * Selected* fields and closes the form; Cancel closes it with SelectedOK false. Picking a path
 * from the combo box or by browsing moves it to the front of the MRU list and saves that list to
 * user settings.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace App.Forms
{
    public class QuantityReportsForm : Bentley.MstnPlatformNET.WinForms.Adapter
	{
		/// <summary>
		/// The caller reads these after the form closes. They are only meaningful when SelectedOK
		/// is true, which selectCurrentReport sets only after every check passes.
		/// </summary>
		internal bool SelectedOK = false;
		internal string SelectedDatabasePath = "";
		internal string SelectedReportName = "";
		internal string SelectedReportDescription = "";
		internal string SelectedReportPath = "";
		internal string SelectedTemplatePath = "";
		internal bool SelectedUppercase = false;

		/// <summary>
		/// Activated fires every time the form regains focus, so this flag limits loading to the
		/// first activation.
		/// </summary>
		private bool formActivated = false;
		/// <summary>
		/// Stays null until the first activation, and AddAndOrderMRUs indexes into it directly.
		/// </summary>
		private List<string> MRUs;
		/// <summary>
		/// Full path of the folder last scanned, used to rebuild report and template paths from the
		/// file name shown in the list.
		/// </summary>
		private string reportsFolderPath = "";
		/// <summary>
		/// Set while FillComboBox rebuilds the combo box, so the resulting SelectedIndexChanged
		/// events do not reorder the MRU list.
		/// </summary>
		private bool suspendEventHandling = false;

        public QuantityReportsForm()
		{
			InitializeComponent();

			// add event handlers
			this.Activated += new System.EventHandler(QuantityReportsForm_Activated);
			ReportsListView.DoubleClick += new System.EventHandler(ReportsListView_DoubleClick);
			cboDatabasePath.SelectedIndexChanged += new System.EventHandler(cboDatabasePath_SelectedIndexChanged);
			btnDatabaseBrowse.Click += new System.EventHandler(btnDatabaseBrowse_Click);
		}

        private void QuantityReportsForm_Activated( object sender, System.EventArgs e )
		{
			try
			{
				// has this form already been activated?
				if( formActivated )
				{
					return;
				}
				formActivated = true;

				// Settings are reloaded before anything is read, and loading stops if the settings
				// document is missing.
				Application.Settings.Reload();
				if( Application.Settings.Peltelin.Doc == null )
				{
					// Settings error - hasProjectFolder() shows error
					return;
				}

				// load the quantity reports
				loadReportsListView();
		
				// read the MRU paths from the settings file
				MRUs = Application.Settings.User.GetMRUs( "QuantityReportsForm/MRU" );

				// Fill the Database path combobox
				FillComboBox( cboDatabasePath, MRUs );
				cboDatabasePath.Focus();
			}
			catch( System.Exception ex )
			{
				Application.ShowException( ex );
			}
		}

		/// <summary>
		/// Reads the folder attribute of the QuantityReports node and expands configuration
		/// variables in it where possible. If the folder does not exist, the list stays empty and
		/// reportsFolderPath keeps its previous value.
		/// </summary>
		private void loadReportsListView()
		{
			// clear the list
			ReportsListView.SelectedItems.Clear();
			ReportsListView.Items.Clear();

			if( Application.Settings.Peltelin.Doc == null )
			{
				// Settings error - hasProjectFolder() shows error
				return;
			}

			// get folder from the settings file
			XmlNode node = Application.Settings.Peltelin.Doc.SelectSingleNode( "/LinkedDataManager/QuantityReports" );
			string folderPath = BELTALOR.Helpers.XmlHelper.GetAttributeValue( node, "folder" );
			try
			{
				// If expansion throws, the raw attribute text is used as the path.
				folderPath = AddInMain.ComApp.ActiveWorkspace.ExpandConfigurationVariable( folderPath );
			}
			catch
			{
				// expansion of path variable not necessary
			}

			folderPath = folderPath.Trim();
			if( ! Directory.Exists( folderPath ) )
			{
				return;
			}

			// get the files from the folder
			DirectoryInfo folder = new DirectoryInfo( folderPath );
			// Only .xml files directly in the folder are listed; subfolders are not searched.
			FileInfo[] files = folder.GetFiles( "*.xml" );
			reportsFolderPath = folder.FullName;
			
			// add each report file to the list
			foreach( FileInfo file in files )
			{
				addReportToListView( file.FullName );
			}
		}

		/// <summary>
		/// A file is listed only if an .xlsx with the same base name sits beside it and its root
		/// element is ComputationSummaryBox. Load or parse errors just leave the file out. For
		/// example, Walls.xml with a blank description becomes the row ("Walls", "Walls").
		/// </summary>
		private void addReportToListView( string filePath )
		{
			try
			{
				// does the report and template exist
				if( ! File.Exists( filePath ) )
				{
					return;
				}

				string templatePath = Path.ChangeExtension( filePath, "xlsx" );
				if( ! File.Exists( templatePath ) )
				{
					return;
				}

				// read the xml documenent
				XmlDocument doc = new XmlDocument();
				doc.Load( filePath );
				XmlNode reportNode = doc.SelectSingleNode( "/ComputationSummaryBox" );
				if( reportNode == null )
				{
					return;
				}

				// create the values
				string reportName = Path.GetFileNameWithoutExtension( filePath );
				string reportDescription = BELTALOR.Helpers.XmlHelper.GetAttributeValue( reportNode, "description" ).Trim();
				if( reportDescription == "" )
				{
					reportDescription = reportName;
				}

				// add the item to the list
				ReportsListView.Items.Add( new ListViewItem( new string[]{ reportDescription, reportName } ) );
			}
			catch
			{
				// ignore
			}
		}

		/// <summary>
		/// Checks run in this order: a list row is selected, the database text is not blank, the
		/// database file exists, then the report and template files exist. Each failure shows a
		/// message and leaves the form open. The files are checked again because they may have
		/// changed since the list was built.
		/// </summary>
		private void selectCurrentReport()
		{
			try
			{
				// has a list item been selected
				if( ReportsListView.SelectedItems.Count < 1 )
				{
					return;
				}

				// get the entered database path
				string databasePath = cboDatabasePath.Text.Trim();
				if( databasePath == "" )
				{
                    Application.ShowMessage( "Quantity Manager database not selected." );
					return;
				}

				// convert to an absolute path
				databasePath = Application.GetAbsolutePath( databasePath );
				if( ! File.Exists( databasePath ) )
				{
					Application.ShowMessage( "File not found: \n\n" + databasePath );
					return;
				}

				// get the report and template paths
				string reportName = ReportsListView.SelectedItems[0].SubItems[1].Text;
				string reportDescription = ReportsListView.SelectedItems[0].SubItems[0].Text;
				string reportPath = reportsFolderPath + Path.DirectorySeparatorChar + reportName + ".xml";
				string templatePath = reportsFolderPath + Path.DirectorySeparatorChar + reportName + ".xlsx";

				if( ! File.Exists( reportPath ) )
				{
					Application.ShowMessage( "File not found: \n\n" + reportPath );
					return;
				}
				if( ! File.Exists( templatePath ) )
				{
					Application.ShowMessage( "File not found: \n\n" + templatePath );
					return;
				}

				// save the selected items
				SelectedDatabasePath    = databasePath;
				SelectedReportPath	    = reportPath;
				SelectedTemplatePath    = templatePath;
				SelectedReportName      = reportName;
				SelectedReportDescription = reportDescription;
                SelectedUppercase       = chkUppercase.Checked;
				// SelectedOK is set last, so it is true only when every Selected* value has passed
				// validation.
				SelectedOK = true;
				this.Close();
			}
			catch( System.Exception ex )
			{
				Application.ShowException( ex );
			}
		}

		/// <summary>
		/// The file dialog opens at the current path if that file exists, otherwise in the active
		/// design file's folder. GetRelativePath returning its input unchanged is treated as the
		/// file lying outside the project directory, and such a file is rejected.
		/// </summary>
		private void selectDatabaseFile()
		{
			try
			{
				string relativePath = cboDatabasePath.Text.Trim();
				string selectFilePath = Application.GetAbsolutePath( relativePath );

				// if the path is blank, start in the dgn directory
				if( selectFilePath == "" || !File.Exists( selectFilePath ) )
				{
					selectFilePath = Path.GetDirectoryName( AddInMain.ComApp.ActiveDesignFile.FullName );
					selectFilePath = selectFilePath + Path.DirectorySeparatorChar;
				}

				// get the path
				selectFilePath = Application.GetFileOpen( this, selectFilePath, "mdb" );
				if( selectFilePath == "" )
				{
					return;
				}

				// set the relative path and enter it into the list
				relativePath = Application.GetRelativePath( selectFilePath );
				if( relativePath == selectFilePath )
				{
					Application.ShowMessage( "Selected database not within the current project directory." );
					return;
				}
				AddAndOrderMRUs( relativePath );

				// Fill the  database path combobox
				FillComboBox( cboDatabasePath, MRUs );
				// This runs after suspension has ended, so it raises SelectedIndexChanged. That
				// calls AddAndOrderMRUs again with the entry already at index 0, which only saves
				// the settings again.
				cboDatabasePath.SelectedIndex = 0;
			}
			catch( System.Exception ex )
			{
				Application.ShowException( ex );
			}
		}

		/// <summary>
		/// Moves relativePath to the front. [a,b,c,d,e] with c becomes [c,a,b,d,e]. A new x shifts
		/// indexes 0–3 down into 1–4, giving [x,a,b,c,d]; e is dropped, and entries past index 4
		/// are untouched. The list is saved in every case, including when relativePath is already
		/// first.
		/// </summary>
		private void AddAndOrderMRUs( string relativePath )
		{
			int iMRU = MRUs.IndexOf( relativePath );
			if( iMRU != 0 )
			{
				// move entries down one position from this position
				if( iMRU > 0 )
				{
					// it exists in the MRU list, just shuffle the entries
					for( ; iMRU > 0; iMRU-- )
					{
						MRUs[iMRU] = MRUs[iMRU-1];
					}
				}
				else
				{
					// it does not exist in the MRU list, remove last entry and shuffle entries
					iMRU = 4;
					for( ; iMRU > 0; iMRU-- )
					{
						MRUs[iMRU] = MRUs[iMRU-1];
					}
				}
				
				// set the first entry
				MRUs[0] = relativePath;
			}

			// save the new MRUs into the user settings
			Application.Settings.User.SetMRUs( "QuantityReportsForm/MRU", MRUs );
			Application.Settings.User.SaveUserSettings();
		}

		/// <summary>
		/// Blank entries are skipped and the others are trimmed. Sorted is turned off so the items
		/// keep MRU order. Any exception leaves the combo box partly filled, and suspension is
		/// still cleared afterwards.
		/// </summary>
		private void FillComboBox( ComboBox comboBox, List<string> items )
		{
			suspendEventHandling = true;
			try
			{
				comboBox.SelectedIndex = -1;
				comboBox.Items.Clear();
				comboBox.Text = "";
				comboBox.Sorted = false;

				foreach( string itemTmp in items )
				{
					string item = itemTmp.Trim();
					if( item != "" )
					{
						comboBox.Items.Add( item );
					}
				}
			}
			catch
			{
				// ignore
			}
			suspendEventHandling = false;
		}

		private void btnDatabaseBrowse_Click(object sender, System.EventArgs e)
		{
			selectDatabaseFile();
		}

		private void ReportsListView_DoubleClick(object sender, System.EventArgs e)
		{
			selectCurrentReport();
		}

		private void cboDatabasePath_SelectedIndexChanged( object sender, System.EventArgs e )
		{
			// ignore the change because event handling is suspended?
			if( suspendEventHandling )
				return;
 
			// reorder MRUs
			AddAndOrderMRUs( cboDatabasePath.Text );
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			selectCurrentReport();
		}

		/// <summary>
		/// This button is also the form's CancelButton, so pressing Escape runs this handler.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			try
			{
				SelectedOK = false;
				this.Close();
			}
			catch( System.Exception ex )
			{
				Application.ShowException( ex );
			}
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( QuantityReportsForm ) );
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.cboDatabasePath = new System.Windows.Forms.ComboBox();
			this.btnDatabaseBrowse = new System.Windows.Forms.Button();
			this.lblDatabasePath = new System.Windows.Forms.Label();
			this.ReportsListView = new System.Windows.Forms.ListView();
			this.DescriptionColumn = new System.Windows.Forms.ColumnHeader();
			this.NameColumn = new System.Windows.Forms.ColumnHeader();
			this.chkUppercase = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnOK.Location = new System.Drawing.Point(219, 371);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "&OK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(325, 371);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Location = new System.Drawing.Point(-10, 356);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(661, 5);
			this.groupBox1.TabIndex = 9;
			this.groupBox1.TabStop = false;
			// 
			// cboDatabasePath
			// 
			this.cboDatabasePath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.cboDatabasePath.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cboDatabasePath.Location = new System.Drawing.Point(180, 16);
			this.cboDatabasePath.Name = "cboDatabasePath";
            this.cboDatabasePath.FormattingEnabled = true;
            this.cboDatabasePath.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboDatabasePath.Size = new System.Drawing.Size(370, 20);
			this.cboDatabasePath.TabIndex = 0;
			// 
			// btnDatabaseBrowse
			// 
			this.btnDatabaseBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnDatabaseBrowse.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnDatabaseBrowse.Image = ((System.Drawing.Image)(resources.GetObject("btnDatabaseBrowse.Image")));
			this.btnDatabaseBrowse.Location = new System.Drawing.Point(555, 14);
			this.btnDatabaseBrowse.Name = "btnDatabaseBrowse";
			this.btnDatabaseBrowse.Size = new System.Drawing.Size(28, 23);
			this.btnDatabaseBrowse.TabIndex = 1;
			this.btnDatabaseBrowse.UseVisualStyleBackColor = true;
			// 
			// lblDatabasePath
			// 
			this.lblDatabasePath.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDatabasePath.Location = new System.Drawing.Point(20, 19);
			this.lblDatabasePath.Name = "lblDatabasePath";
			this.lblDatabasePath.Size = new System.Drawing.Size(153, 13);
			this.lblDatabasePath.TabIndex = 14;
            this.lblDatabasePath.Text = "Quantity Manager Database:";
			this.lblDatabasePath.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// ReportsListView
			// 
			this.ReportsListView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ReportsListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.DescriptionColumn,
            this.NameColumn});
			this.ReportsListView.FullRowSelect = true;
			this.ReportsListView.GridLines = true;
			this.ReportsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.ReportsListView.HideSelection = false;
			this.ReportsListView.Location = new System.Drawing.Point(12, 70);
			this.ReportsListView.MultiSelect = false;
			this.ReportsListView.Name = "ReportsListView";
			this.ReportsListView.ShowGroups = false;
			this.ReportsListView.Size = new System.Drawing.Size(595, 280);
			this.ReportsListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.ReportsListView.TabIndex = 3;
			this.ReportsListView.UseCompatibleStateImageBehavior = false;
			this.ReportsListView.View = System.Windows.Forms.View.Details;
			// 
			// DescriptionColumn
			// 
			this.DescriptionColumn.Text = "Report Description";
			this.DescriptionColumn.Width = 416;
			// 
			// NameColumn
			// 
			this.NameColumn.Text = "File Name";
			this.NameColumn.Width = 150;
			// 
			// chkUppercase
			// 
			this.chkUppercase.AutoSize = true;
			this.chkUppercase.Location = new System.Drawing.Point(183, 44);
		    this.chkUppercase.Name = "chkUppercase";
			this.chkUppercase.Size = new System.Drawing.Size(297, 17);
			this.chkUppercase.TabIndex = 2;
			this.chkUppercase.Text = "Force all text imported from database to be UPPER CASE";
			this.chkUppercase.UseVisualStyleBackColor = true;
			// 
			// QuantityReportsForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF( 6, 13 );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(619, 406);
			this.ControlBox = false;
			this.Controls.Add(this.chkUppercase);
			this.Controls.Add(this.ReportsListView);
			this.Controls.Add(this.cboDatabasePath);
			this.Controls.Add(this.btnDatabaseBrowse);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.lblDatabasePath);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "QuantityReportsForm";
			this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Quantity Manager Summary Reports";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		private System.Windows.Forms.Button btnDatabaseBrowse;
		private System.Windows.Forms.ComboBox cboDatabasePath;
		private System.Windows.Forms.Label lblDatabasePath;
		private System.Windows.Forms.ListView ReportsListView;
		private System.Windows.Forms.ColumnHeader DescriptionColumn;
		private System.Windows.Forms.ColumnHeader NameColumn;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.CheckBox chkUppercase;
	}
}
