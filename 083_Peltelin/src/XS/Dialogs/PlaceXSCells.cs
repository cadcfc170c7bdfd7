/*
 * A settings dialog that builds one XML command for placing cross-section cells over a search grid
 * and sends it to the host application through App.SendMessage. On Load it fills the controls and
 * a set of string fields from App.xmlSettings. Those fields are the only store for the symbology
 * of five element kinds; the shared text boxes show just the kind selected in lstSearchSymbology
 * and write back on Leave. A Match request goes out through App.PostMessage, and its XML reply
 * comes back through Messenger_MessageReceivedEvent, which hands it to the Set*Symbology method
 * for that kind. Closing the form is cancelled and passed to the host unless AllowClose was first
 * set by a CloseApplication message.
 */
namespace Peltelin.XS.Dialogs
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Xml;

    using Peltelin.Helpers;

	//
	// Summary description for PlaceXSCells.
	//
	internal class PlaceXSCells : System.Windows.Forms.Form
	{
		//
		// Define form's member variable
		//

		//   Custom data
		private string StationLV;
		/// <summary>
		/// With StationLV above, these hold the level, color, style and weight for station text as
		/// raw strings, which are copied into the command XML without any parsing.
		/// </summary>
		private string StationCO;
		private string StationST;
		private string StationWT;
		/// <summary>
		/// Level, color, style and weight for the search grid lines, written under
		/// DisplayGridDefinition/Symbology in the command.
		/// </summary>
		private string GridLV;
		private string GridCO;
		private string GridST;
		private string GridWT;
		/// <summary>
		/// Ground line symbology; unlike the other groups it is also written back into the
		/// Ground_EX criteria of App.xmlSettings, because the command takes its CriteriaList from
		/// there.
		/// </summary>
		private string GroundlineLV;
		private string GroundlineCO;
		private string GroundlineST;
		private string GroundlineWT;
		/// <summary>
		/// Level, color, style and weight for the placed cell, sent as CellSymbology.
		/// </summary>
		private string CellLV;
		private string CellCO;
		private string CellST;
		private string CellWT;
		/// <summary>
		/// Font and height travel in TextSettings and are the only values edited through txtFont
		/// and txtHeight, which are visible only when the list is on its last entry.
		/// </summary>
		private string CellFont;
		private string CellHeight;
		/// <summary>
		/// Symbology for the CL elevation text, shown when lstSearchSymbology is on index 0.
		/// </summary>
		private string ElevationLV;
		private string ElevationCO;
		private string ElevationST;
		private string ElevationWT;


		//
		// Private form data elements (winforms)
		//
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuItem6;
		private System.Windows.Forms.MenuItem mnuFile;
		private System.Windows.Forms.MenuItem mnuFileExit;
		private System.Windows.Forms.MenuItem mnuHelp;
		private System.Windows.Forms.MenuItem mnuHelpContents;
		private System.Windows.Forms.MenuItem mnuHelpAbout;

		//
		// Additional private form data elements
		//
		internal Peltelin.Application App;
		/// <summary>
		/// Set only by a CloseApplication message; while false, PlaceXSCells_Closing cancels every
		/// close and asks the host to close instead.
		/// </summary>
		internal bool AllowClose = false;
		internal bool SaveChangesFlag = false;
		/// <summary>
		/// Guards the one-time setup in PlaceXSCells_Activated so the window handle is sent and the
		/// position is set only on the first activation.
		/// </summary>
		private bool FormInitialized = false;

		//
		// Namespace form references
		//
		private AboutDialog DlgAboutDialog;
		private System.Windows.Forms.TabControl tabControlXSCells;
		private System.Windows.Forms.TabPage tabPageChainInfo;
		private System.Windows.Forms.TabPage tabPageSearchInfo;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.GroupBox groupBoxSearchGrid;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.GroupBox groupBoxOffset;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.Label label16;
		private System.Windows.Forms.Label label17;
		private System.Windows.Forms.Label label18;
		private System.Windows.Forms.TextBox txtBeginStation;
		private System.Windows.Forms.TextBox txtChainName;
		/// <summary>
		/// Its Text, not its index, picks which CrossSection* method fills the XSCells node in
		/// CreateCommandXML.
		/// </summary>
		private System.Windows.Forms.ComboBox cboSearchOrder;
		private System.Windows.Forms.TextBox txtFont;
		private System.Windows.Forms.TextBox txtHeight;
		private System.Windows.Forms.NumericUpDown numericUpDownRatio;
		private System.Windows.Forms.Button btnPlaceCells;
		private System.Windows.Forms.TabPage tabPageSymbology;
		/// <summary>
		/// Index 0 to 4 maps to elevation text, ground line, station text, search grid and cell;
		/// every symbology handler branches on this index.
		/// </summary>
		private System.Windows.Forms.ListBox lstSearchSymbology;
		private System.Windows.Forms.Label label35;
		private System.Windows.Forms.TextBox txtWeight;
		private System.Windows.Forms.TextBox txtStyle;
		private System.Windows.Forms.TextBox txtColor;
		private System.Windows.Forms.TextBox txtLevel;
		private System.Windows.Forms.Label lblHeight;
		private System.Windows.Forms.Label lblFont;
		private System.Windows.Forms.Button btnMatchSymbology;
		/// <summary>
		/// Amount added to the station value for each successive cell in the search order.
		/// </summary>
		private System.Windows.Forms.NumericUpDown numericUpDownStationIncrement;
		private System.Windows.Forms.NumericUpDown numericUpDownOffsetLeft;
		private System.Windows.Forms.NumericUpDown numericUpDownOffsetRight;
		/// <summary>
		/// Column and row counts have a minimum of 1, so the grid always has at least one cell.
		/// </summary>
		private System.Windows.Forms.NumericUpDown numericUpDownGridColCount;
		private System.Windows.Forms.NumericUpDown numericUpDownGridRowCount;
		private System.Windows.Forms.NumericUpDown numericUpDownGridColSpacing;
		private System.Windows.Forms.NumericUpDown numericUpDownGridRowSpacing;
		// "End: Namespace form references"


		//
		// Constructor
		//
		internal PlaceXSCells(Peltelin.Application app) : base()
		{
			// Save a reference to the Application component
			App = app;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}


		//
		// Destructor
		//
		protected override void Dispose(bool disposing)
		{
			// The container holds the components created with it in InitializeComponent, such as
			// the main menu, so it is disposed only on an explicit Dispose and not from a
			// finalizer.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			// Runs in both cases so the base form releases its own handle and controls.
			base.Dispose(disposing);
		}




	//
	// Message receipt event methods
	//

		internal bool ConnectToMS = true;

		//
		// PlaceXSCells Form Events
		//
		private void PlaceXSCells_Load(object sender, System.EventArgs e)
		{
			//define paths to xml meta data
			string xml_path = "/XSSettingsMetaData/PlaceXSCells";

			//initalize form with default values from App.settings document

			//chain info tab
			txtChainName.Text = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/ChainInfoDefaults", "name");
			txtBeginStation.Text = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/ChainInfoDefaults", "begin_station");
			// Each NumericUpDown throws ArgumentOutOfRangeException if the settings value is
			// outside its range; here that range is 0 to 10000, and Convert throws first on text
			// that is not numeric.
			numericUpDownStationIncrement.Value = Convert.ToDecimal(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/ChainInfoDefaults", "increment_value"));
			// The ratio box has a minimum of 1 and the default maximum of 100, so a settings value
			// of 0 stops the load.
			numericUpDownRatio.Value = Convert.ToInt32(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/ChainInfoDefaults", "ratio"));

			//search area tab
			GridLV = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/SearchGridDefaults/Symbology", "level");
			// Symbology is held in fields and not in controls, because the same four text boxes
			// serve all five element kinds.
			GridCO = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/SearchGridDefaults/Symbology", "color");
			GridST = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/SearchGridDefaults/Symbology", "style");
			GridWT = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/SearchGridDefaults/Symbology", "weight");	
			
			// The counts must be 1 to 5000 and the spacings 0 to 10000, following the ranges set
			// in InitializeComponent.
			numericUpDownGridColCount.Value = Convert.ToInt32(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/SearchGridDefaults/Columns", "count"));
			numericUpDownGridColSpacing.Value = Convert.ToDecimal(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/SearchGridDefaults/Columns", "spacing"));
			numericUpDownGridRowCount.Value = Convert.ToInt32(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/SearchGridDefaults/Rows", "count"));
			numericUpDownGridRowSpacing.Value = Convert.ToDecimal(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/SearchGridDefaults/Rows", "spacing"));
			// The index must be 0 to 2 to match the three order strings; -1 leaves no order
			// selected, and CreateCommandXML then adds no XSCells node.
			cboSearchOrder.SelectedIndex = Convert.ToInt32(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path+"/SearchGridDefaults/Order", "index_val"));

			StationLV = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/StationTextDefaults/Symbology", "level");
			StationCO = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/StationTextDefaults/Symbology", "color");
			StationST = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/StationTextDefaults/Symbology", "style");
			StationWT = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/StationTextDefaults/Symbology", "weight");			
			
			ElevationLV = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CLTextDefaults/Symbology", "level");
			ElevationCO = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CLTextDefaults/Symbology", "color");
			ElevationST = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CLTextDefaults/Symbology", "style");
			ElevationWT = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CLTextDefaults/Symbology", "weight");	
			
			// The ground line values come from the same Ground_EX criteria node that
			// SetGroundlineSymbology and the Leave handlers later write to.
			GroundlineLV = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CriteriaList/Criteria[@name='Ground_EX']/Symbology", "level");
			GroundlineCO = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CriteriaList/Criteria[@name='Ground_EX']/Symbology", "color");
			GroundlineST = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CriteriaList/Criteria[@name='Ground_EX']/Symbology", "style");
			GroundlineWT = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/CriteriaList/Criteria[@name='Ground_EX']/Symbology", "weight");
		
			CellLV = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/Symbology", "level");
			CellCO = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/Symbology", "color");
			CellST = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/Symbology", "style");
			CellWT = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/Symbology", "weight");
			// Font and height are kept as text and are checked for numbers only when the user
			// edits them (txtFont_Validated, txtHeight_Validated).
			CellFont = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/TextSettings", "font");
			CellHeight = XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/TextSettings", "height");

			// Both offsets must lie within 0 to 5000.
			numericUpDownOffsetLeft.Value = Convert.ToDecimal(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/Offsets", "lt"));
			numericUpDownOffsetRight.Value = Convert.ToDecimal(XmlHelper.GetAttributeValue(App.xmlSettings, xml_path + "/XSCellDefaults/Offsets", "rt"));

			// Selecting index 0 fires SelectedIndexChanged, which fills the text boxes from the
			// fields just loaded, so this must come after every field assignment above.
			lstSearchSymbology.SelectedIndex=0;
			SaveChangesFlag = false;

		}



		/// <summary>
		/// Runs on every activation; the first one also registers the window handle with the host
		/// and places the form.
		/// </summary>
		private void PlaceXSCells_Activated(object sender, System.EventArgs e)
		{
			// FormInitialized is set before the message is sent, so a nested activation during
			// SendMessage does not repeat the setup.
			if (!FormInitialized)
			{
				//send activation XML message
				FormInitialized = true;
				// The handle is sent as its decimal ToString form after a fixed command prefix.
				string message = "SetAppWindowOwned:" + this.Handle.ToString();
				App.SendMessage(message);

				//Set desktop location
				SetDesktopLocation(200,150);
			}

			//---------------------------------------------------
			//these lines of codes fix bug that occurs in MicroStation 848441 and later, where a modal dialog brought up via .NET loses its keyboard focus when user clicks on MicroStation's top menu items (the top menu items need to have focus in order for the selected items to activate).
			//
			//If focus is on MessageBoxEx, set MicroStation active
			if (App.MessageBoxExFocus()) return;
			// Reached only when App.MessageBoxExFocus() returns false.
			App.ActivateModalForm();
			//---------------------------------------------------
		}

		/// <summary>
		/// The close request is passed to the host and this close is cancelled; the form closes
		/// later when the host answers with a CloseApplication message, which sets AllowClose and
		/// calls Close again.
		/// </summary>
		private void PlaceXSCells_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			//Wait for CloseMessage via message center
			if (!AllowClose)
			{
				//Force MicroStation's window to top
				App.SendMessage("SetMicroStationTop");

				// When ConnectToMS is false the method returns before e.Cancel is set, so the form
				// closes at once without contacting the host.
				string status = "";
				if (ConnectToMS)
				{
					status = App.SendMessage("XSCELLsCMD:CloseApplication");
				}
				else
				{
					return;
				}

				// Any text the host returns from the close command is shown to the user, but the
				// close is cancelled either way.
				if (status.Length > 0)
				{
					MessageBox.Show(status);
				}

				e.Cancel = true;
			}
		}
		



		
		
		


		//
		// Message receipt event handlers
		//
		internal string Messenger_MessageReceivedEvent(string message_data)
		{
			// Splits at the first colon only, so "MatchSymbology:<xml a='1:2'/>" gives msg
			// "MatchSymbology" and keeps any later colons in msg_data; with no colon the whole
			// string is the command and msg_data stays empty.
			string msg = "";
			string msg_data = "";

			//Seperate message command from data
			int index = message_data.IndexOf(":");
			if (index >= 0)
			{
				msg = message_data.Substring(0, index);
				msg_data = message_data.Substring(index + 1);
			}
			else
			{
				msg = message_data;
			}

			//
			// Respond to form messages
			//
			if (msg == "CloseApplication")
			{
				// AllowClose must be set before Close so that PlaceXSCells_Closing lets this close
				// through.
				AllowClose = true;
				Close();
				return "";
			}

			// Accepted and ignored; it still returns an empty reply like every other branch.
			if (msg == "SystemEvent_NewDesignFile")
			{
				return "";
			}
			
			if (msg == "MatchSymbology")
			{
				// msg_data must be well-formed XML here; LoadXml throws XmlException on an empty
				// or malformed payload.
				XmlDocument match_xml = new XmlDocument();
				match_xml.LoadXml(msg_data);
				// calling_cmd echoes the value that btnMatchSymbology_Click put in its request,
				// which decides which group of fields the reply updates; an unknown value changes
				// nothing.
				string calling_cmd = XmlHelper.GetAttributeValue(match_xml, "/MatchSymbology", "calling_cmd");

				if (calling_cmd == "STATIONTEXT")
				{
					SetStationTextSymbology(msg_data);
				}

				if (calling_cmd == "CLELEVATIONTEXT")
				{
					SetCLElevationTextSymbology(msg_data);
				}

				if (calling_cmd == "XSCELL")
				{
					SetXSCELLSymbology(msg_data);
				}

				if (calling_cmd == "SEARCHGRID")
				{
					SetGridSymbology(msg_data);
				}

				if (calling_cmd == "GROUNDLINE")
				{
					SetGroundlineSymbology(msg_data);
				}

				return "";
			}

			return ""; // Unrecognized message
		}


		//
		// Dialog Events
		//
		
		private void btnPlaceCells_Click(object sender, System.EventArgs e)
		{
			// The command text is the fixed prefix followed by the whole XML document from
			// CreateCommandXML on one string.
			App.SendMessage("XSCELLsCMD:DrawXSCell:" + CreateCommandXML());
		}

		/// <summary>
		/// Close goes through PlaceXSCells_Closing, so Exit normally asks the host to close the
		/// dialog and does not close it directly.
		/// </summary>
		private void mnuFileExit_Click(object sender, System.EventArgs e)
		{
			Close();
		}


		//
		// Misc define methods
		//
		private string CreateCommandXML()
		{
			// Counts and spacings are read once here and used for the grid lines; the
			// CrossSection* methods read the same controls again for the cell rectangles.
			double grid_row_spacing = Convert.ToDouble(numericUpDownGridRowSpacing.Value);
			double grid_col_spacing = Convert.ToDouble(numericUpDownGridColSpacing.Value);
			int grid_rows = Convert.ToInt32(numericUpDownGridRowCount.Value);
			int grid_cols = Convert.ToInt32(numericUpDownGridColCount.Value);

			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml("<PlaceXSCells></PlaceXSCells>");
			XmlNode node_root = xml_doc.SelectSingleNode("/PlaceXSCells");

			//PlaceXSCells element
			XmlHelper.AppendAttribute(node_root, "chain_name", txtChainName.Text);
			// cellname is fixed to "XSCELL" below, whatever the user enters.
			XmlHelper.AppendAttribute(node_root, "ratio", numericUpDownRatio.Value.ToString());
			XmlHelper.AppendAttribute(node_root, "cellname", "XSCELL");

			//<CriteriaList> node
			XmlNode criteria_node = App.xmlSettings.SelectSingleNode("/XSSettingsMetaData/PlaceXSCells/CriteriaList");
			// The criteria are copied from App.xmlSettings as they stand now, so ground line edits
			// already written there are included.
			XmlHelper.CopyNode(criteria_node, node_root);

			//<CellSymbology> node
			XmlNode node_cell_symbology = XmlHelper.CreateChildNode(node_root, "CellSymbology");
			XmlHelper.AppendAttribute(node_cell_symbology, "color", CellCO);
			XmlHelper.AppendAttribute(node_cell_symbology, "level", CellLV);
			XmlHelper.AppendAttribute(node_cell_symbology, "style", CellST);
			XmlHelper.AppendAttribute(node_cell_symbology, "weight", CellWT);

			//<TextSettings> node
			XmlNode node_text = XmlHelper.CreateChildNode(node_root, "TextSettings");
			XmlHelper.AppendAttribute(node_text, "font", CellFont);
			XmlHelper.AppendAttribute(node_text, "height", CellHeight);
			// The text width is always "20.0"; only font and height come from the form.
			XmlHelper.AppendAttribute(node_text, "width", "20.0");
			
			//<BaseLineOffsets> node
			XmlNode node_offsets = XmlHelper.CreateChildNode(node_root, "BaseLineOffsets");
			XmlHelper.AppendAttribute(node_offsets, "left", numericUpDownOffsetLeft.Value.ToString());
			XmlHelper.AppendAttribute(node_offsets, "right", numericUpDownOffsetRight.Value.ToString());

			//<StationTextSymbology> node
			XmlNode node_stn_text_symbology = XmlHelper.CreateChildNode(node_root, "StationTextSymbology");
			XmlHelper.AppendAttribute(node_stn_text_symbology, "color", StationCO);
			XmlHelper.AppendAttribute(node_stn_text_symbology, "level", StationLV);
			XmlHelper.AppendAttribute(node_stn_text_symbology, "style", StationST);
			XmlHelper.AppendAttribute(node_stn_text_symbology, "weight", StationWT);

			//<ElevationTextSymbology> node
			XmlNode node_elev_text_symbology = XmlHelper.CreateChildNode(node_root, "ElevationTextSymbology");
			XmlHelper.AppendAttribute(node_elev_text_symbology, "color", ElevationCO);
			XmlHelper.AppendAttribute(node_elev_text_symbology, "level", ElevationLV);
			XmlHelper.AppendAttribute(node_elev_text_symbology, "style", ElevationST);
			XmlHelper.AppendAttribute(node_elev_text_symbology, "weight", ElevationWT);

			//<SearchOrigin> node
			XmlNode node_search_origin = XmlHelper.CreateChildNode(node_root, "SearchOrigin");
			XmlNode node_point = XmlHelper.CreateChildNode(node_search_origin, "Point");
			// The search origin point is written with empty order and coordinates.
			XmlHelper.AppendAttribute(node_point, "order", "");
			XmlHelper.AppendAttribute(node_point, "x", "");
			XmlHelper.AppendAttribute(node_point, "y", "");
			XmlHelper.AppendAttribute(node_point, "z", "");

			//<DisplayGridDefinition> node	
			XmlNode node_grid = XmlHelper.CreateChildNode(node_root, "DisplayGridDefinition");
			
			//<Symbology> node
			XmlNode node_grid_symbology = XmlHelper.CreateChildNode(node_grid, "Symbology");
			XmlHelper.AppendAttribute(node_grid_symbology, "color", GridCO);
			XmlHelper.AppendAttribute(node_grid_symbology, "level", GridLV);
			XmlHelper.AppendAttribute(node_grid_symbology, "style", GridST);
			XmlHelper.AppendAttribute(node_grid_symbology, "weight", GridWT);


			//<LineDefinition>
			int ref_id = 0;
			// ref_id runs on across both loops; with 2 columns and 3 rows the constant-x lines get
			// ids 1 to 3 and the constant-y lines get ids 4 to 7.
			double y1, x1, y2, x2;

			//"row" lines
			for (int c=0; c<=grid_cols; c++)
			{
				// c runs from 0 to grid_cols inclusive, giving grid_cols + 1 lines at x = c *
				// column spacing from y 0 to y = rows * row spacing; with 2 columns at 100 and 3
				// rows at 50 that is x = 0, 100 and 200, each from y 0 to y 150.
				ref_id += 1;

				//<LineDefinition> node
				XmlNode node_line_row = XmlHelper.CreateChildNode(node_grid, "LineDefinition");
				XmlHelper.AppendAttribute(node_line_row, "ref_id", ref_id.ToString());

				//line start point
				x1 = c * grid_col_spacing;
				y2 = grid_rows * grid_row_spacing;

				//<Point>
				XmlNode node_point_row1 = XmlHelper.CreateChildNode(node_line_row, "Point");
				XmlHelper.AppendAttribute(node_point_row1, "order", "1");
				XmlHelper.AppendAttribute(node_point_row1, "x", x1.ToString());
				XmlHelper.AppendAttribute(node_point_row1, "y", "0.0");
				XmlHelper.AppendAttribute(node_point_row1, "z", "0.0");
								

				//line end point
				XmlNode node_point_row2 = XmlHelper.CreateChildNode(node_line_row, "Point");
				XmlHelper.AppendAttribute(node_point_row2, "order", "2");
				XmlHelper.AppendAttribute(node_point_row2, "x", x1.ToString());
				XmlHelper.AppendAttribute(node_point_row2, "y", y2.ToString());
				XmlHelper.AppendAttribute(node_point_row2, "z", "0.0");
			}


			//"column" lines
			for (int r=0; r<=grid_rows; r++)
			{
				// r runs from 0 to grid_rows inclusive, giving grid_rows + 1 lines at y = r * row
				// spacing from x 0 to x = cols * column spacing; with the same numbers that is y =
				// 0, 50, 100 and 150, each from x 0 to x 200.
				ref_id += 1;

				//<LineDefinition> node
				XmlNode node_line_col = XmlHelper.CreateChildNode(node_grid, "LineDefinition");
				XmlHelper.AppendAttribute(node_line_col, "ref_id", ref_id.ToString());

				//line start point
				y1 = r * grid_row_spacing;
				x2 = grid_cols * grid_col_spacing;

				//<Point>
				XmlNode node_point_col1 = XmlHelper.CreateChildNode(node_line_col, "Point");
				XmlHelper.AppendAttribute(node_point_col1, "order", "1");
				XmlHelper.AppendAttribute(node_point_col1, "x", "0.0");
				XmlHelper.AppendAttribute(node_point_col1, "y", y1.ToString());
				XmlHelper.AppendAttribute(node_point_col1, "z", "0.0");

								
				//line end point
				XmlNode node_point_col2 = XmlHelper.CreateChildNode(node_line_col, "Point");
				XmlHelper.AppendAttribute(node_point_col2, "order", "2");
				XmlHelper.AppendAttribute(node_point_col2, "x", x2.ToString());
				XmlHelper.AppendAttribute(node_point_col2, "y", y1.ToString());
				XmlHelper.AppendAttribute(node_point_col2, "z", "0.0");
			}

			// The order is matched on the displayed text, so these strings must stay the same as
			// the combo box items in InitializeComponent; at most one branch runs.
			if (cboSearchOrder.Text == "Bottom to Top / Left to Right")
			{
				CrossSectionBotToTopLtoR(ref node_root);
			}

			if (cboSearchOrder.Text == "Top to Bottom / Left to Right")
			{
				CrossSectionTopToBotLtoR(ref node_root);
			}

			if (cboSearchOrder.Text == "Left to Right / Bottom to Top")
			{
				CrossSectionLtoRBotToTop(ref node_root);
			}
			


			// The whole document is returned as one XML string without an XML declaration.
			return xml_doc.OuterXml;
		}

		/// <summary>
		/// Fills XSCells one column at a time, left to right, with stations rising up each column;
		/// for 2 columns and 2 rows, start 100 and increment 50, it gives 100 at (0,0), 150 at
		/// (0,1), 200 at (1,0) and 250 at (1,1) as (column, row).
		/// </summary>
		private void CrossSectionBotToTopLtoR(ref XmlNode root_node)
					{

						int num_row = Convert.ToInt32(numericUpDownGridRowCount.Value);
						int num_col = Convert.ToInt32(numericUpDownGridColCount.Value);
						double grid_row_space = Convert.ToDouble(numericUpDownGridRowSpacing.Value);
						double grid_col_space = Convert.ToDouble(numericUpDownGridColSpacing.Value);
						double x1, x2, y1, y2;

						
						string str_stn = "";
						string str_region = "";
						int int_region = 0;

						//Check for regions
						if (txtBeginStation.Text.Length > 0)
						{
							// A begin station such as "12+00 / A" gives slash index 6, so the
							// station part is "12+00 " (not trimmed) and the region is "A".
							int_region = txtBeginStation.Text.IndexOf("/");
							if (int_region < 0)
							{
								//There is no region, Format station display
								str_stn = txtBeginStation.Text;
							}
							else
							{
								//Trim off the region if there is one
								if (int_region > 0)
								{
									// A leading slash leaves the station part empty, and an empty
									// box leaves both parts empty; each of these empty strings is
									// then passed to ConvertStationTextToValue.
									str_stn = txtBeginStation.Text.Substring(0, int_region);
								}
					
								// A trailing slash with nothing after it leaves no region.
								if (int_region + 1 < txtBeginStation.Text.Length)
								{
									str_region = txtBeginStation.Text.Substring(int_region + 1);
									str_region = str_region.Trim();
								}
							}
						}

						
						// Only the first station is parsed; later ones are derived by adding the
						// increment to this double.
						double current_station = App.FormatMethods.ConvertStationTextToValue(str_stn);
						double increment = Convert.ToDouble(numericUpDownStationIncrement.Value);


						XmlNode node_xscells = XmlHelper.CreateChildNode(root_node, "XSCells");
						for (int c=0; c<num_col;c++)
						{
							for (int r=0; r<num_row; r++)
							{
								//Station
								str_stn = current_station.ToString();
								// The station is written as the double's ToString, with the
								// trimmed region appended after " / " when there is one.
								if (str_region.Length > 0)
								{
									str_stn = str_stn + " / " + str_region;
								}

                                // The increment is added after the current value is captured, so
                                // the first cell gets the begin station itself.
                                current_station += increment;


								XmlNode node_xscell = XmlHelper.CreateChildNode(node_xscells, "XSCell");
                                XmlHelper.AppendAttribute(node_xscell, "station", str_stn);
								
								XmlNode node_cl = XmlHelper.CreateChildNode(node_xscell, "CLPoint");
								XmlHelper.AppendAttribute(node_cl, "elevation", "");
								XmlHelper.AppendAttribute(node_cl, "x", "");
								XmlHelper.AppendAttribute(node_cl, "y", "");
								XmlHelper.AppendAttribute(node_cl, "z", "");
								
								XmlNode node_searchrange = XmlHelper.CreateChildNode(node_xscell, "SearchRange");

								// Cell (c, r) covers the rectangle from (c * column spacing, r *
								// row spacing) to the next grid corner; with spacings 100 and 50,
								// cell (1, 2) spans (100, 100) to (200, 150).
								x1 = c * grid_col_space;
								y1 = r * grid_row_space;

								XmlNode node_point1 = XmlHelper.CreateChildNode(node_searchrange, "Point");
								XmlHelper.AppendAttribute(node_point1, "order", "1");
								XmlHelper.AppendAttribute(node_point1, "x", x1.ToString());
								XmlHelper.AppendAttribute(node_point1, "y", y1.ToString());
								XmlHelper.AppendAttribute(node_point1, "z", "0.0");
				
								x2 = (c+1) * grid_col_space;
								y2 = (r+1) * grid_row_space;
				
								XmlNode node_point2 = XmlHelper.CreateChildNode(node_searchrange, "Point");
								XmlHelper.AppendAttribute(node_point2, "order", "2");
								XmlHelper.AppendAttribute(node_point2, "x", x2.ToString());
								XmlHelper.AppendAttribute(node_point2, "y", y2.ToString());
								XmlHelper.AppendAttribute(node_point2, "z", "0.0");

							}
						}
					
					}

		/// <summary>
		/// Same station parsing and XML as CrossSectionBotToTopLtoR, but each column is walked from
		/// its top cell down.
		/// </summary>
		private void CrossSectionTopToBotLtoR(ref XmlNode root_node)
		{
			int num_row = Convert.ToInt32(numericUpDownGridRowCount.Value);
			int num_col = Convert.ToInt32(numericUpDownGridColCount.Value);
			double grid_row_space = Convert.ToDouble(numericUpDownGridRowSpacing.Value);
			double grid_col_space = Convert.ToDouble(numericUpDownGridColSpacing.Value);
			double x1, x2, y1, y2;
						
			string str_stn = "";
			string str_region = "";
			int int_region = 0;

			//Check for regions
			if (txtBeginStation.Text.Length > 0)
			{
				int_region = txtBeginStation.Text.IndexOf("/");
				if (int_region < 0)
				{
					//There is no region, Format station display
					str_stn = txtBeginStation.Text;
				}
				else
				{
					//Trim off the region if there is one
					if (int_region > 0)
					{
						str_stn = txtBeginStation.Text.Substring(0, int_region);
					}
					
					if (int_region + 1 < txtBeginStation.Text.Length)
					{
						str_region = txtBeginStation.Text.Substring(int_region + 1);
						str_region = str_region.Trim();
					}
				}
			}

						
			double current_station = App.FormatMethods.ConvertStationTextToValue(str_stn);
			double increment = Convert.ToDouble(numericUpDownStationIncrement.Value);


			XmlNode node_xscells = XmlHelper.CreateChildNode(root_node, "XSCells");
			for (int c=0; c<num_col;c++)
			{
				// r counts down from num_row to 1, so the first cell in each column is the top
				// one; with 3 rows at 50 the y ranges go 100 to 150, then 50 to 100, then 0 to 50.
				for (int r=num_row; r>0; r--)
				{
					//Station
					str_stn = current_station.ToString();
					if (str_region.Length > 0)
					{
						str_stn = str_stn + " / " + str_region;
					}
					current_station += increment;


					XmlNode node_xscell = XmlHelper.CreateChildNode(node_xscells, "XSCell");
					XmlHelper.AppendAttribute(node_xscell, "station", str_stn);
								
					XmlNode node_cl = XmlHelper.CreateChildNode(node_xscell, "CLPoint");
					XmlHelper.AppendAttribute(node_cl, "elevation", "");
					XmlHelper.AppendAttribute(node_cl, "x", "");
					XmlHelper.AppendAttribute(node_cl, "y", "");
					XmlHelper.AppendAttribute(node_cl, "z", "");
								
					XmlNode node_searchrange = XmlHelper.CreateChildNode(node_xscell, "SearchRange");

					x1 = c * grid_col_space;
					// Using r - 1 and r keeps the rectangles on the same grid as the ascending
					// version, only in reverse order.
					y1 = (r-1)*grid_row_space;

					XmlNode node_point1 = XmlHelper.CreateChildNode(node_searchrange, "Point");
					XmlHelper.AppendAttribute(node_point1, "order", "1");
					XmlHelper.AppendAttribute(node_point1, "x", x1.ToString());
					XmlHelper.AppendAttribute(node_point1, "y", y1.ToString());
					XmlHelper.AppendAttribute(node_point1, "z", "0.0");
				
					x2 = (c+1) * grid_col_space;
					y2 = r * grid_row_space;
				
					XmlNode node_point2 = XmlHelper.CreateChildNode(node_searchrange, "Point");
					XmlHelper.AppendAttribute(node_point2, "order", "2");
					XmlHelper.AppendAttribute(node_point2, "x", x2.ToString());
					XmlHelper.AppendAttribute(node_point2, "y", y2.ToString());
					XmlHelper.AppendAttribute(node_point2, "z", "0.0");
				}
			}
					
		}

		/// <summary>
		/// Same parsing and XML again, but the walk goes along each row left to right before
		/// stepping up to the next row.
		/// </summary>
		private void CrossSectionLtoRBotToTop(ref XmlNode root_node)
		{
			int num_row = Convert.ToInt32(numericUpDownGridRowCount.Value);
			int num_col = Convert.ToInt32(numericUpDownGridColCount.Value);
			double grid_row_space = Convert.ToDouble(numericUpDownGridRowSpacing.Value);
			double grid_col_space = Convert.ToDouble(numericUpDownGridColSpacing.Value);
			double x1, x2, y1, y2;
						
			string str_stn = "";
			string str_region = "";
			int int_region = 0;

			//Check for regions
			if (txtBeginStation.Text.Length > 0)
			{
				int_region = txtBeginStation.Text.IndexOf("/");
				if (int_region < 0)
				{
					//There is no region, Format station display
					str_stn = txtBeginStation.Text;
				}
				else
				{
					//Trim off the region if there is one
					if (int_region > 0)
					{
						str_stn = txtBeginStation.Text.Substring(0, int_region);
					}
					
					if (int_region + 1 < txtBeginStation.Text.Length)
					{
						str_region = txtBeginStation.Text.Substring(int_region + 1);
						str_region = str_region.Trim();
					}
				}
			}

						
			double current_station = App.FormatMethods.ConvertStationTextToValue(str_stn);
			double increment = Convert.ToDouble(numericUpDownStationIncrement.Value);


			XmlNode node_xscells = XmlHelper.CreateChildNode(root_node, "XSCells");
			// Rows are the outer loop here, so with 2 columns, start 100 and increment 50, the
			// bottom row gets 100 and 150 and the row above gets 200 and 250.
			for (int r=0; r<num_row; r++)
			{
				for (int c=0; c<num_col;c++)
				{
					//Station
					str_stn = current_station.ToString();
					if (str_region.Length > 0)
					{
						str_stn = str_stn + " / " + str_region;
					}
					current_station += increment;


					XmlNode node_xscell = XmlHelper.CreateChildNode(node_xscells, "XSCell");
					XmlHelper.AppendAttribute(node_xscell, "station", str_stn);
								
					XmlNode node_cl = XmlHelper.CreateChildNode(node_xscell, "CLPoint");
					XmlHelper.AppendAttribute(node_cl, "elevation", "");
					XmlHelper.AppendAttribute(node_cl, "x", "");
					XmlHelper.AppendAttribute(node_cl, "y", "");
					XmlHelper.AppendAttribute(node_cl, "z", "");
								
					XmlNode node_searchrange = XmlHelper.CreateChildNode(node_xscell, "SearchRange");

					x1 = c * grid_col_space;
					y1 = r * grid_row_space;

					XmlNode node_point1 = XmlHelper.CreateChildNode(node_searchrange, "Point");
					XmlHelper.AppendAttribute(node_point1, "order", "1");
					XmlHelper.AppendAttribute(node_point1, "x", x1.ToString());
					XmlHelper.AppendAttribute(node_point1, "y", y1.ToString());
					XmlHelper.AppendAttribute(node_point1, "z", "0.0");
				
					x2 = (c+1) * grid_col_space;
					y2 = (r+1) * grid_row_space;
				
					XmlNode node_point2 = XmlHelper.CreateChildNode(node_searchrange, "Point");
					XmlHelper.AppendAttribute(node_point2, "order", "2");
					XmlHelper.AppendAttribute(node_point2, "x", x2.ToString());
					XmlHelper.AppendAttribute(node_point2, "y", y2.ToString());
					XmlHelper.AppendAttribute(node_point2, "z", "0.0");

				}
			}
				
		}


		private void button2_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// ModalForm is set before the About dialog is shown, which ties it to the same modal
		/// handling App uses for this form.
		/// </summary>
		private void mnuHelpAbout_Click(object sender, System.EventArgs e)
		{
			string about_string = "PELTELIN Place XSCELLs Utility: This utility places the XSCELL cell into existing cross sections.";
			DlgAboutDialog = new Peltelin.XS.Dialogs.AboutDialog(this.App, about_string);
			App.ModalForm = DlgAboutDialog;
			App.ShowChildForm(DlgAboutDialog);
		}

		/// <summary>
		/// Validated fires after focus leaves the box; the text is replaced with the display form
		/// that FormatMethods returns, and any exception resets it to zero station.
		/// </summary>
		private void txtBeginStation_Validated(object sender, System.EventArgs e)
		{
			try
			{
				txtBeginStation.Text = App.FormatMethods.ValidatedStationRegionDisplay(txtBeginStation.Text);
			}
			catch
			{
				txtBeginStation.Text = "0+00.00";
			}
		}

		/// <summary>
		/// Builds a request template with empty lv/co/st/wt attributes for the kind selected in the
		/// list; the host's answer arrives later through Messenger_MessageReceivedEvent with the
		/// same calling_cmd.
		/// </summary>
		private void btnMatchSymbology_Click(object sender, System.EventArgs e)
		{
			string match_function = "XSCELLsCMD:MatchSymbology:";

			// With no selection (index -1) none of the branches runs and only the bare command
			// prefix is posted.
			if (lstSearchSymbology.SelectedIndex == 0)
			{	
				//for use with CL_ELEVATION_TEXT symbology match
				match_function += "<MatchSymbology elem_type='TEXT' calling_cmd='CLELEVATIONTEXT' >";
				match_function += "<Symbology lv='' co='' st='' wt='' />";
				match_function += "<TextSettings font='' />";
				match_function += "</MatchSymbology>";
			}
			
			if (lstSearchSymbology.SelectedIndex == 1)
			{	
				//for use with GROUNDLINE symbology match
				match_function += "<MatchSymbology elem_type='LINE' calling_cmd='GROUNDLINE' >";
				match_function += "<Symbology lv='' co='' st='' wt='' />";
				match_function += "<TextSettings font='' />";
				match_function += "</MatchSymbology>";
			}
			
			if (lstSearchSymbology.SelectedIndex == 2)
			{	
				//for use with STATION_TEXT symbology match
				match_function += "<MatchSymbology elem_type='TEXT' calling_cmd='STATIONTEXT' >";
				match_function += "<Symbology lv='' co='' st='' wt='' />";
				match_function += "<TextSettings font='' />";
				match_function += "</MatchSymbology>";
			}

			if (lstSearchSymbology.SelectedIndex == 3)
			{	
				//for use with SEARCH_GRID symbology match
				match_function += "<MatchSymbology elem_type='LINE' calling_cmd='SEARCHGRID' >";
				match_function += "<Symbology lv='' co='' st='' wt='' />";
				match_function += "<TextSettings font='' />";
				match_function += "</MatchSymbology>";
			}

			// The cell request is the only one that fills in the font, using the current CellFont.
			if (lstSearchSymbology.SelectedIndex == 4)
			{	
				//for use with XSCELL symbology match
				match_function += "<MatchSymbology elem_type='LINE' calling_cmd='XSCELL' >";
				match_function += "<Symbology lv='' co='' st='' wt='' />";
				match_function += "<TextSettings font='";
				match_function += CellFont + "' />";
				match_function += "</MatchSymbology>";
			}


			App.PostMessage(match_function);
			

		}

		/// <summary>
		/// Each Set* method reads lv/co/st/wt from the reply's Symbology element, whereas the
		/// settings file uses level/color/style/weight.
		/// </summary>
		private void SetGridSymbology(string match_xml)
		{
			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml(match_xml);
			string node_path = "/MatchSymbology/Symbology";
				
			GridLV = XmlHelper.GetAttributeValue(xml_doc, node_path, "lv");
			GridCO = XmlHelper.GetAttributeValue(xml_doc, node_path, "co");
			GridST = XmlHelper.GetAttributeValue(xml_doc, node_path, "st");
			GridWT = XmlHelper.GetAttributeValue(xml_doc, node_path, "wt");
			
			UpdateSymbologyDisplay();
		}

		private void SetStationTextSymbology(string match_xml)
		{
			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml(match_xml);
			string node_path = "/MatchSymbology/Symbology";
						
			StationLV = XmlHelper.GetAttributeValue(xml_doc, node_path, "lv");
			StationCO = XmlHelper.GetAttributeValue(xml_doc, node_path, "co");
			StationST = XmlHelper.GetAttributeValue(xml_doc, node_path, "st");
			StationWT = XmlHelper.GetAttributeValue(xml_doc, node_path, "wt");
				
			UpdateSymbologyDisplay();
		}

		private void SetCLElevationTextSymbology(string match_xml)
		{
			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml(match_xml);
			string node_path = "/MatchSymbology/Symbology";
			
			ElevationLV = XmlHelper.GetAttributeValue(xml_doc, node_path, "lv");
			ElevationCO = XmlHelper.GetAttributeValue(xml_doc, node_path, "co");
			ElevationST = XmlHelper.GetAttributeValue(xml_doc, node_path, "st");
			ElevationWT = XmlHelper.GetAttributeValue(xml_doc, node_path, "wt");
			
			UpdateSymbologyDisplay();
		}

		private void SetGroundlineSymbology(string match_xml)
		{
			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml(match_xml);
			string node_path = "/MatchSymbology/Symbology";
			
			GroundlineLV = XmlHelper.GetAttributeValue(xml_doc, node_path, "lv");
			GroundlineCO = XmlHelper.GetAttributeValue(xml_doc, node_path, "co");
			GroundlineST = XmlHelper.GetAttributeValue(xml_doc, node_path, "st");
			GroundlineWT = XmlHelper.GetAttributeValue(xml_doc, node_path, "wt");

			// The matched ground line values are also stored in App.xmlSettings so that the next
			// CreateCommandXML copies them with the CriteriaList.
			node_path = "/XSSettingsMetaData/PlaceXSCells/CriteriaList/Criteria[@name='Ground_EX']/Symbology";
			
			XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "level", GroundlineLV);
			XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "color", GroundlineCO);
			XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "style", GroundlineST);
			XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "weight", GroundlineWT);
			
			UpdateSymbologyDisplay();
		}

		/// <summary>
		/// Besides symbology, the cell reply also sets CellFont from its TextSettings; CellHeight
		/// is left as it was.
		/// </summary>
		private void SetXSCELLSymbology(string match_xml)
		{
			XmlDocument xml_doc = new XmlDocument();
			xml_doc.LoadXml(match_xml);
			string node_path = "/MatchSymbology/Symbology";
			
			CellLV = XmlHelper.GetAttributeValue(xml_doc, node_path, "lv");
			CellCO = XmlHelper.GetAttributeValue(xml_doc, node_path, "co");
			CellST = XmlHelper.GetAttributeValue(xml_doc, node_path, "st");
			CellWT = XmlHelper.GetAttributeValue(xml_doc, node_path, "wt");
			
			node_path = "/MatchSymbology/TextSettings";
			CellFont = XmlHelper.GetAttributeValue(xml_doc, node_path, "font");
				
			UpdateSymbologyDisplay();
		}


		private void lstSearchSymbology_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			UpdateSymbologyDisplay();
		}

		/// <summary>
		/// Each Leave handler stores the box text into the field group of the selected kind; with
		/// nothing selected the edit is dropped.
		/// </summary>
		private void txtLevel_Leave(object sender, System.EventArgs e)
		{
			//CL_ELEVATION_TEXT
			if (lstSearchSymbology.SelectedIndex == 0)	
			{
				ElevationLV = txtLevel.Text;
			}
			
			//GROUND_LINE
			if (lstSearchSymbology.SelectedIndex == 1)	
			{
				GroundlineLV = txtLevel.Text;

				// Ground line edits go to App.xmlSettings as well as the field, for the same
				// reason as in SetGroundlineSymbology.
				string node_path = "/XSSettingsMetaData/PlaceXSCells/CriteriaList/Criteria[@name='Ground_EX']/Symbology";
				XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "level", GroundlineLV);

			}
			
			//STATION_TEXT (General Cell Level)
			if (lstSearchSymbology.SelectedIndex == 2)
			{
				StationLV = txtLevel.Text;
			}
			
			//SEARCH_GRID
			if (lstSearchSymbology.SelectedIndex == 3)
			{
				GridLV = txtLevel.Text;
			}

			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				CellLV = txtLevel.Text;
			}
		}

		/// <summary>
		/// Same pattern as txtLevel_Leave for color.
		/// </summary>
		private void txtColor_Leave(object sender, System.EventArgs e)
		{
			//CL_ELEVATION_TEXT
			if (lstSearchSymbology.SelectedIndex == 0)	
			{
				ElevationCO = txtColor.Text;
			}

			//GROUND_LINE
			if (lstSearchSymbology.SelectedIndex == 1)	
			{
				GroundlineCO = txtColor.Text;

				string node_path = "/XSSettingsMetaData/PlaceXSCells/CriteriaList/Criteria[@name='Ground_EX']/Symbology";
				XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "color", GroundlineCO);

			}

			//STATION_TEXT (General Cell Level)
			if (lstSearchSymbology.SelectedIndex == 2)
			{
				StationCO = txtColor.Text;
			}
			
			//SEARCH_GRID
			if (lstSearchSymbology.SelectedIndex == 3)
			{
				GridCO = txtColor.Text;
			}

			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				CellCO = txtColor.Text;
			}
		}

		/// <summary>
		/// Same pattern as txtLevel_Leave for style.
		/// </summary>
		private void txtStyle_Leave(object sender, System.EventArgs e)
		{
			//CL_ELEVATION_TEXT
			if (lstSearchSymbology.SelectedIndex == 0)	
			{
				ElevationST = txtStyle.Text;
			}
			
			//GROUND_LINE
			if (lstSearchSymbology.SelectedIndex == 1)	
			{
				GroundlineST = txtStyle.Text;

				string node_path = "/XSSettingsMetaData/PlaceXSCells/CriteriaList/Criteria[@name='Ground_EX']/Symbology";
				XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "style", GroundlineST);

			}

			//STATION_TEXT (General Cell Level)
			if (lstSearchSymbology.SelectedIndex == 2)
			{
				StationST = txtStyle.Text;
			}
			
			//SEARCH_GRID
			if (lstSearchSymbology.SelectedIndex == 3)
			{
				GridST = txtStyle.Text;
			}

			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				CellST = txtStyle.Text;
			}
		}

		/// <summary>
		/// Same pattern as txtLevel_Leave for weight.
		/// </summary>
		private void txtWeight_Leave(object sender, System.EventArgs e)
		{
			//CL_ELEVATION_TEXT
			if (lstSearchSymbology.SelectedIndex == 0)	
			{
				ElevationWT = txtWeight.Text;
			}
			
			//GROUND_LINE
			if (lstSearchSymbology.SelectedIndex == 1)	
			{
				GroundlineWT = txtWeight.Text;

				string node_path = "/XSSettingsMetaData/PlaceXSCells/CriteriaList/Criteria[@name='Ground_EX']/Symbology";
				XmlHelper.SetAttributeValue(App.xmlSettings, node_path, "weight", GroundlineWT);
			}

			//STATION_TEXT (General Cell Level)
			if (lstSearchSymbology.SelectedIndex == 2)
			{
				StationWT = txtWeight.Text;
			}
			
			//SEARCH_GRID
			if (lstSearchSymbology.SelectedIndex == 3)
			{
				GridWT = txtWeight.Text;
			}

			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				CellWT = txtWeight.Text;
			}
		}

		/// <summary>
		/// Font and height apply only to the cell kind, the only one for which these boxes are
		/// shown.
		/// </summary>
		private void txtFont_Leave(object sender, System.EventArgs e)
		{
			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				CellFont = txtFont.Text;
			}
		}

		private void txtHeight_Leave(object sender, System.EventArgs e)
		{
			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				CellHeight = txtHeight.Text;
			}

		}

		/// <summary>
		/// Font and height are hidden and cleared first, then shown again only for index 4;
		/// assigning Text here does not raise Leave, so refreshing the display never writes back
		/// into the fields.
		/// </summary>
		private void UpdateSymbologyDisplay()
		{
			lblFont.Visible = false;
			txtFont.Visible = false;
			txtFont.Text = "";

			lblHeight.Visible = false;
			txtHeight.Visible = false;
			txtHeight.Text = "";

			//CL_ELEVATION_TEXT
			if (lstSearchSymbology.SelectedIndex == 0)
			{
				txtLevel.Text = ElevationLV;
				txtColor.Text = ElevationCO;
				txtStyle.Text = ElevationST;
				txtWeight.Text = ElevationWT;
			}

			//GROUND_LINE
			if (lstSearchSymbology.SelectedIndex == 1)
			{
				txtLevel.Text = GroundlineLV;
				txtColor.Text = GroundlineCO;
				txtStyle.Text = GroundlineST;
				txtWeight.Text = GroundlineWT;
			}

			//STATION_TEXT (General Cell Level)
			if (lstSearchSymbology.SelectedIndex == 2)
			{
				txtLevel.Text = StationLV;
				txtColor.Text = StationCO;
				txtStyle.Text = StationST;
				txtWeight.Text = StationWT;
			}

			//SEARCH_GRID
			if (lstSearchSymbology.SelectedIndex == 3)
			{
				txtLevel.Text = GridLV;
				txtColor.Text = GridCO;
				txtStyle.Text = GridST;
				txtWeight.Text = GridWT;
			}

			//XSCELL
			if (lstSearchSymbology.SelectedIndex == 4)
			{
				lblFont.Visible = true;
				txtFont.Visible = true;
				lblHeight.Visible = true;
				txtHeight.Visible = true;

				txtLevel.Text = CellLV;
				txtColor.Text = CellCO;
				txtStyle.Text = CellST;
				txtWeight.Text = CellWT;

				txtFont.Text = CellFont;
				txtHeight.Text = CellHeight;
			}
		}

		/// <summary>
		/// Leave has already copied the text into CellFont, so after an invalid entry the box is
		/// reset to "0" and Leave is called again; for example "abc" ends as CellFont "0".
		/// </summary>
		private void txtFont_Validated(object sender, System.EventArgs e)
		{
			try
			{
				Convert.ToInt32(txtFont.Text);
			}
			catch
			{
				txtFont.Text = "0";
				txtFont_Leave(sender, e);
			}
		}

		/// <summary>
		/// Same as txtFont_Validated, but it checks for a double and falls back to "1.0".
		/// </summary>
		private void txtHeight_Validated(object sender, System.EventArgs e)
		{
			try
			{
				Convert.ToDouble(txtHeight.Text);
			}
			catch
			{
				txtHeight.Text = "1.0";
				txtHeight_Leave(sender, e);
			}
		}

		/// <summary>
		/// Switching TopMost on and back off lifts the form above other windows once without
		/// leaving it topmost.
		/// </summary>
		private void PlaceXSCells_Deactivate(object sender, System.EventArgs e)
		{
			TopMost = true;
			TopMost = false;
		}



	
#region Windows Form Designer generated code
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		//
		// Required method for Designer support - do not modify
		// the contents of this method with the code editor
		//
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PlaceXSCells));
			this.mainMenu = new System.Windows.Forms.MainMenu(this.components);
			this.mnuFile = new System.Windows.Forms.MenuItem();
			this.mnuFileExit = new System.Windows.Forms.MenuItem();
			this.mnuHelp = new System.Windows.Forms.MenuItem();
			this.mnuHelpContents = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.mnuHelpAbout = new System.Windows.Forms.MenuItem();
			this.btnPlaceCells = new System.Windows.Forms.Button();
			this.tabControlXSCells = new System.Windows.Forms.TabControl();
			this.tabPageChainInfo = new System.Windows.Forms.TabPage();
			this.groupBoxOffset = new System.Windows.Forms.GroupBox();
			this.numericUpDownOffsetRight = new System.Windows.Forms.NumericUpDown();
			this.numericUpDownOffsetLeft = new System.Windows.Forms.NumericUpDown();
			this.label12 = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.numericUpDownRatio = new System.Windows.Forms.NumericUpDown();
			this.label5 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.txtBeginStation = new System.Windows.Forms.TextBox();
			this.txtChainName = new System.Windows.Forms.TextBox();
			this.numericUpDownStationIncrement = new System.Windows.Forms.NumericUpDown();
			this.tabPageSearchInfo = new System.Windows.Forms.TabPage();
			this.groupBoxSearchGrid = new System.Windows.Forms.GroupBox();
			this.numericUpDownGridRowSpacing = new System.Windows.Forms.NumericUpDown();
			this.numericUpDownGridColSpacing = new System.Windows.Forms.NumericUpDown();
			this.numericUpDownGridRowCount = new System.Windows.Forms.NumericUpDown();
			this.numericUpDownGridColCount = new System.Windows.Forms.NumericUpDown();
			this.cboSearchOrder = new System.Windows.Forms.ComboBox();
			this.label10 = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.tabPageSymbology = new System.Windows.Forms.TabPage();
			this.lstSearchSymbology = new System.Windows.Forms.ListBox();
			this.btnMatchSymbology = new System.Windows.Forms.Button();
			this.txtColor = new System.Windows.Forms.TextBox();
			this.txtLevel = new System.Windows.Forms.TextBox();
			this.label18 = new System.Windows.Forms.Label();
			this.label17 = new System.Windows.Forms.Label();
			this.label16 = new System.Windows.Forms.Label();
			this.label15 = new System.Windows.Forms.Label();
			this.txtWeight = new System.Windows.Forms.TextBox();
			this.txtStyle = new System.Windows.Forms.TextBox();
			this.txtHeight = new System.Windows.Forms.TextBox();
			this.txtFont = new System.Windows.Forms.TextBox();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblFont = new System.Windows.Forms.Label();
			this.label35 = new System.Windows.Forms.Label();
			this.tabControlXSCells.SuspendLayout();
			this.tabPageChainInfo.SuspendLayout();
			this.groupBoxOffset.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetRight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetLeft)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRatio)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownStationIncrement)).BeginInit();
			this.tabPageSearchInfo.SuspendLayout();
			this.groupBoxSearchGrid.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridRowSpacing)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridColSpacing)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridRowCount)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridColCount)).BeginInit();
			this.tabPageSymbology.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainMenu
			// 
			this.mainMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.mnuFile,
																					 this.mnuHelp});
			// 
			// mnuFile
			// 
			this.mnuFile.Index = 0;
			this.mnuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuFileExit});
			this.mnuFile.Text = "&File";
			// 
			// mnuFileExit
			// 
			this.mnuFileExit.Index = 0;
			this.mnuFileExit.Text = "E&xit";
			this.mnuFileExit.Click += new System.EventHandler(this.mnuFileExit_Click);
			// 
			// mnuHelp
			// 
			this.mnuHelp.Index = 1;
			this.mnuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuHelpContents,
																					this.menuItem6,
																					this.mnuHelpAbout});
			this.mnuHelp.Text = "&Help";
			// 
			// mnuHelpContents
			// 
			this.mnuHelpContents.Index = 0;
			this.mnuHelpContents.Text = "&Contents";
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 1;
			this.menuItem6.Text = "-";
			// 
			// mnuHelpAbout
			// 
			this.mnuHelpAbout.Index = 2;
			this.mnuHelpAbout.Text = "&About";
			this.mnuHelpAbout.Click += new System.EventHandler(this.mnuHelpAbout_Click);
			// 
			// btnPlaceCells
			// 
			this.btnPlaceCells.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnPlaceCells.Image = ((System.Drawing.Image)(resources.GetObject("btnPlaceCells.Image")));
			this.btnPlaceCells.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnPlaceCells.Location = new System.Drawing.Point(81, 122);
			this.btnPlaceCells.Name = "btnPlaceCells";
			this.btnPlaceCells.Size = new System.Drawing.Size(120, 37);
			this.btnPlaceCells.TabIndex = 6;
			this.btnPlaceCells.Text = "Place Cells";
			this.btnPlaceCells.Click += new System.EventHandler(this.btnPlaceCells_Click);
			// 
			// tabControlXSCells
			// 
			this.tabControlXSCells.Controls.Add(this.tabPageChainInfo);
			this.tabControlXSCells.Controls.Add(this.tabPageSearchInfo);
			this.tabControlXSCells.Controls.Add(this.tabPageSymbology);
			this.tabControlXSCells.Location = new System.Drawing.Point(5, 5);
			this.tabControlXSCells.Name = "tabControlXSCells";
			this.tabControlXSCells.SelectedIndex = 0;
			this.tabControlXSCells.Size = new System.Drawing.Size(297, 188);
			this.tabControlXSCells.TabIndex = 1;
			// 
			// tabPageChainInfo
			// 
			this.tabPageChainInfo.Controls.Add(this.numericUpDownStationIncrement);
			this.tabPageChainInfo.Controls.Add(this.label1);
			this.tabPageChainInfo.Controls.Add(this.txtBeginStation);
			this.tabPageChainInfo.Controls.Add(this.txtChainName);
			this.tabPageChainInfo.Controls.Add(this.groupBoxOffset);
			this.tabPageChainInfo.Controls.Add(this.label3);
			this.tabPageChainInfo.Controls.Add(this.label2);
			this.tabPageChainInfo.Controls.Add(this.btnPlaceCells);
			this.tabPageChainInfo.Location = new System.Drawing.Point(4, 22);
			this.tabPageChainInfo.Name = "tabPageChainInfo";
			this.tabPageChainInfo.Size = new System.Drawing.Size(289, 162);
			this.tabPageChainInfo.TabIndex = 0;
			this.tabPageChainInfo.Text = "Chain Info";
			// 
			// groupBoxOffset
			// 
			this.groupBoxOffset.Controls.Add(this.numericUpDownOffsetRight);
			this.groupBoxOffset.Controls.Add(this.numericUpDownOffsetLeft);
			this.groupBoxOffset.Controls.Add(this.label12);
			this.groupBoxOffset.Controls.Add(this.label11);
			this.groupBoxOffset.Controls.Add(this.numericUpDownRatio);
			this.groupBoxOffset.Controls.Add(this.label5);
			this.groupBoxOffset.Controls.Add(this.label4);
			this.groupBoxOffset.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.groupBoxOffset.Location = new System.Drawing.Point(8, 44);
			this.groupBoxOffset.Name = "groupBoxOffset";
			this.groupBoxOffset.Size = new System.Drawing.Size(270, 75);
			this.groupBoxOffset.TabIndex = 2;
			this.groupBoxOffset.TabStop = false;
			this.groupBoxOffset.Text = "Cross Section Settings";
			// 
			// numericUpDownOffsetRight
			// 
			this.numericUpDownOffsetRight.Location = new System.Drawing.Point(200, 46);
			this.numericUpDownOffsetRight.Increment = new System.Decimal(new int[] {
																					   10,
																					   0,
																					   0,
																					   0});
			this.numericUpDownOffsetRight.Maximum = new System.Decimal(new int[] {
																					  5000,
																					  0,
																					  0,
																					  0});
			this.numericUpDownOffsetRight.Name = "numericUpDownOffsetRight";
			this.numericUpDownOffsetRight.Size = new System.Drawing.Size(64, 20);
			this.numericUpDownOffsetRight.TabIndex = 5;
			this.numericUpDownOffsetRight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// numericUpDownOffsetLeft
			// 
			this.numericUpDownOffsetLeft.Location = new System.Drawing.Point(62, 46);
			this.numericUpDownOffsetLeft.Increment = new System.Decimal(new int[] {
																					  10,
																					  0,
																					  0,
																					  0});
			this.numericUpDownOffsetLeft.Maximum = new System.Decimal(new int[] {
																					 5000,
																					 0,
																					 0,
																					 0});
			this.numericUpDownOffsetLeft.Name = "numericUpDownOffsetLeft";
			this.numericUpDownOffsetLeft.Size = new System.Drawing.Size(64, 20);
			this.numericUpDownOffsetLeft.TabIndex = 4;
			this.numericUpDownOffsetLeft.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label12
			// 
			this.label12.Location = new System.Drawing.Point(130, 50);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(67, 14);
			this.label12.TabIndex = 1;
			this.label12.Text = "Right Offset";
			this.label12.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(2, 50);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(58, 18);
			this.label11.TabIndex = 0;
			this.label11.Text = "Left Offset";
			this.label11.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// numericUpDownRatio
			// 
			this.numericUpDownRatio.Location = new System.Drawing.Point(186, 18);
			this.numericUpDownRatio.Minimum = new System.Decimal(new int[] {
																			   1,
																			   0,
																			   0,
																			   0});
			this.numericUpDownRatio.Name = "numericUpDownRatio";
			this.numericUpDownRatio.Size = new System.Drawing.Size(36, 20);
			this.numericUpDownRatio.TabIndex = 3;
			this.numericUpDownRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownRatio.Value = new System.Decimal(new int[] {
																			 2,
																			 0,
																			 0,
																			 0});
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(172, 20);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(18, 19);
			this.label5.TabIndex = 8;
			this.label5.Text = "1:";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(32, 22);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(146, 18);
			this.label4.TabIndex = 7;
			this.label4.Text = "Horizontal to Vertical Ratio";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(216, 4);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(57, 16);
			this.label3.TabIndex = 6;
			this.label3.Text = "Increment";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(108, 4);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(100, 17);
			this.label2.TabIndex = 5;
			this.label2.Text = "Begin Station";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 4);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 14);
			this.label1.TabIndex = 4;
			this.label1.Text = "Chain Name";
			// 
			// txtBeginStation
			// 
			this.txtBeginStation.Location = new System.Drawing.Point(109, 18);
			this.txtBeginStation.Name = "txtBeginStation";
			this.txtBeginStation.Size = new System.Drawing.Size(101, 20);
			this.txtBeginStation.TabIndex = 1;
			this.txtBeginStation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtBeginStation.Validated += new System.EventHandler(this.txtBeginStation_Validated);
			// 
			// txtChainName
			// 
			this.txtChainName.Location = new System.Drawing.Point(9, 18);
			this.txtChainName.Name = "txtChainName";
			this.txtChainName.Size = new System.Drawing.Size(94, 20);
			this.txtChainName.TabIndex = 0;
			// 
			// numericUpDownStationIncrement
			// 
			this.numericUpDownStationIncrement.Increment = new System.Decimal(new int[] {
																							50,
																							0,
																							0,
																							0});
			this.numericUpDownStationIncrement.Location = new System.Drawing.Point(217, 18);
			this.numericUpDownStationIncrement.Maximum = new System.Decimal(new int[] {
																						  10000,
																						  0,
																						  0,
																						  0});
			this.numericUpDownStationIncrement.Name = "numericUpDownStationIncrement";
			this.numericUpDownStationIncrement.Size = new System.Drawing.Size(62, 20);
			this.numericUpDownStationIncrement.TabIndex = 2;
			this.numericUpDownStationIncrement.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// tabPageSearchInfo
			// 
			this.tabPageSearchInfo.Controls.Add(this.groupBoxSearchGrid);
			this.tabPageSearchInfo.Location = new System.Drawing.Point(4, 22);
			this.tabPageSearchInfo.Name = "tabPageSearchInfo";
			this.tabPageSearchInfo.Size = new System.Drawing.Size(289, 162);
			this.tabPageSearchInfo.TabIndex = 1;
			this.tabPageSearchInfo.Text = "Search Area";
			// 
			// groupBoxSearchGrid
			// 
			this.groupBoxSearchGrid.Controls.Add(this.numericUpDownGridRowSpacing);
			this.groupBoxSearchGrid.Controls.Add(this.numericUpDownGridColSpacing);
			this.groupBoxSearchGrid.Controls.Add(this.numericUpDownGridRowCount);
			this.groupBoxSearchGrid.Controls.Add(this.numericUpDownGridColCount);
			this.groupBoxSearchGrid.Controls.Add(this.cboSearchOrder);
			this.groupBoxSearchGrid.Controls.Add(this.label10);
			this.groupBoxSearchGrid.Controls.Add(this.label9);
			this.groupBoxSearchGrid.Controls.Add(this.label8);
			this.groupBoxSearchGrid.Controls.Add(this.label7);
			this.groupBoxSearchGrid.Controls.Add(this.label6);
			this.groupBoxSearchGrid.Location = new System.Drawing.Point(9, 7);
			this.groupBoxSearchGrid.Name = "groupBoxSearchGrid";
			this.groupBoxSearchGrid.Size = new System.Drawing.Size(272, 147);
			this.groupBoxSearchGrid.TabIndex = 0;
			this.groupBoxSearchGrid.TabStop = false;
			this.groupBoxSearchGrid.Text = "Grid Definition";
			// 
			// numericUpDownGridRowSpacing
			// 
			this.numericUpDownGridRowSpacing.Increment = new System.Decimal(new int[] {
																						   100,
																						   0,
																						   0,
																						   0});
			this.numericUpDownGridRowSpacing.Location = new System.Drawing.Point(158, 58);
			this.numericUpDownGridRowSpacing.Maximum = new System.Decimal(new int[] {
																						10000,
																						0,
																						0,
																						0});
			this.numericUpDownGridRowSpacing.Name = "numericUpDownGridRowSpacing";
			this.numericUpDownGridRowSpacing.Size = new System.Drawing.Size(60, 20);
			this.numericUpDownGridRowSpacing.TabIndex = 10;
			this.numericUpDownGridRowSpacing.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// numericUpDownGridColSpacing
			// 
			this.numericUpDownGridColSpacing.Increment = new System.Decimal(new int[] {
																						  100,
																						  0,
																						  0,
																						  0});
			this.numericUpDownGridColSpacing.Location = new System.Drawing.Point(158, 36);
			this.numericUpDownGridColSpacing.Maximum = new System.Decimal(new int[] {
																						10000,
																						0,
																						0,
																						0});
			this.numericUpDownGridColSpacing.Name = "numericUpDownGridColSpacing";
			this.numericUpDownGridColSpacing.Size = new System.Drawing.Size(60, 20);
			this.numericUpDownGridColSpacing.TabIndex = 8;
			this.numericUpDownGridColSpacing.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// numericUpDownGridRowCount
			// 
			this.numericUpDownGridRowCount.Location = new System.Drawing.Point(108, 58);
			this.numericUpDownGridRowCount.Maximum = new System.Decimal(new int[] {
																					   5000,
																					   0,
																					   0,
																					   0});
			this.numericUpDownGridRowCount.Minimum = new System.Decimal(new int[] {
																					  1,
																					  0,
																					  0,
																					  0});
			this.numericUpDownGridRowCount.Name = "numericUpDownGridRowCount";
			this.numericUpDownGridRowCount.Size = new System.Drawing.Size(45, 20);
			this.numericUpDownGridRowCount.TabIndex = 9;
			this.numericUpDownGridRowCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownGridRowCount.Value = new System.Decimal(new int[] {
																					1,
																					0,
																					0,
																					0});
			// 
			// numericUpDownGridColCount
			// 
			this.numericUpDownGridColCount.Location = new System.Drawing.Point(108, 36);
			this.numericUpDownGridColCount.Maximum = new System.Decimal(new int[] {
																					   5000,
																					   0,
																					   0,
																					   0});
			this.numericUpDownGridColCount.Minimum = new System.Decimal(new int[] {
																					  1,
																					  0,
																					  0,
																					  0});
			this.numericUpDownGridColCount.Name = "numericUpDownGridColCount";
			this.numericUpDownGridColCount.Size = new System.Drawing.Size(45, 20);
			this.numericUpDownGridColCount.TabIndex = 7;
			this.numericUpDownGridColCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownGridColCount.Value = new System.Decimal(new int[] {
																					1,
																					0,
																					0,
																					0});
			// 
			// cboSearchOrder
			// 
			this.cboSearchOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSearchOrder.Items.AddRange(new object[] {
																"Bottom to Top / Left to Right",
																"Top to Bottom / Left to Right",
																"Left to Right / Bottom to Top"});
			this.cboSearchOrder.Location = new System.Drawing.Point(50, 102);
			this.cboSearchOrder.Name = "cboSearchOrder";
			this.cboSearchOrder.Size = new System.Drawing.Size(173, 21);
			this.cboSearchOrder.TabIndex = 11;
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(50, 86);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(116, 18);
			this.label10.TabIndex = 8;
			this.label10.Text = "Grid Search Order";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(160, 22);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(51, 14);
			this.label9.TabIndex = 3;
			this.label9.Text = "Spacing";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(108, 22);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(56, 15);
			this.label8.TabIndex = 2;
			this.label8.Text = "Count";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(52, 34);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(50, 18);
			this.label7.TabIndex = 1;
			this.label7.Text = "Columns";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(52, 54);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(50, 18);
			this.label6.TabIndex = 0;
			this.label6.Text = "Rows";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// tabPageSymbology
			// 
			this.tabPageSymbology.Controls.Add(this.lstSearchSymbology);
			this.tabPageSymbology.Controls.Add(this.btnMatchSymbology);
			this.tabPageSymbology.Controls.Add(this.txtColor);
			this.tabPageSymbology.Controls.Add(this.txtLevel);
			this.tabPageSymbology.Controls.Add(this.label18);
			this.tabPageSymbology.Controls.Add(this.label17);
			this.tabPageSymbology.Controls.Add(this.label16);
			this.tabPageSymbology.Controls.Add(this.label15);
			this.tabPageSymbology.Controls.Add(this.txtWeight);
			this.tabPageSymbology.Controls.Add(this.txtStyle);
			this.tabPageSymbology.Controls.Add(this.txtHeight);
			this.tabPageSymbology.Controls.Add(this.txtFont);
			this.tabPageSymbology.Controls.Add(this.lblHeight);
			this.tabPageSymbology.Controls.Add(this.lblFont);
			this.tabPageSymbology.Controls.Add(this.label35);
			this.tabPageSymbology.Location = new System.Drawing.Point(4, 22);
			this.tabPageSymbology.Name = "tabPageSymbology";
			this.tabPageSymbology.Size = new System.Drawing.Size(289, 162);
			this.tabPageSymbology.TabIndex = 2;
			this.tabPageSymbology.Text = "Search Symbology";
			// 
			// lstSearchSymbology
			// 
			this.lstSearchSymbology.Items.AddRange(new object[] {
																	"CL Elevation Text",
																	"Ground Line",
																	"Station Text",
																	"Search Grid",
																	"XSCELL"});
			this.lstSearchSymbology.Location = new System.Drawing.Point(11, 26);
			this.lstSearchSymbology.Name = "lstSearchSymbology";
			this.lstSearchSymbology.Size = new System.Drawing.Size(120, 82);
			this.lstSearchSymbology.TabIndex = 12;
			this.lstSearchSymbology.SelectedIndexChanged += new System.EventHandler(this.lstSearchSymbology_SelectedIndexChanged);
			// 
			// btnMatchSymbology
			// 
			this.btnMatchSymbology.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnMatchSymbology.Image = ((System.Drawing.Image)(resources.GetObject("btnMatchSymbology.Image")));
			this.btnMatchSymbology.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnMatchSymbology.Location = new System.Drawing.Point(12, 112);
			this.btnMatchSymbology.Name = "btnMatchSymbology";
			this.btnMatchSymbology.Size = new System.Drawing.Size(120, 37);
			this.btnMatchSymbology.TabIndex = 13;
			this.btnMatchSymbology.Text = "Match";
			this.btnMatchSymbology.Click += new System.EventHandler(this.btnMatchSymbology_Click);
			// 
			// txtColor
			// 
			this.txtColor.Location = new System.Drawing.Point(187, 46);
			this.txtColor.Name = "txtColor";
			this.txtColor.Size = new System.Drawing.Size(60, 20);
			this.txtColor.TabIndex = 15;
			this.txtColor.Leave += new System.EventHandler(this.txtColor_Leave);
			// 
			// txtLevel
			// 
			this.txtLevel.Location = new System.Drawing.Point(187, 26);
			this.txtLevel.Name = "txtLevel";
			this.txtLevel.Size = new System.Drawing.Size(94, 20);
			this.txtLevel.TabIndex = 14;
			this.txtLevel.Leave += new System.EventHandler(this.txtLevel_Leave);
			// 
			// label18
			// 
			this.label18.Location = new System.Drawing.Point(161, 88);
			this.label18.Name = "label18";
			this.label18.Size = new System.Drawing.Size(25, 15);
			this.label18.TabIndex = 3;
			this.label18.Text = "WT";
			// 
			// label17
			// 
			this.label17.Location = new System.Drawing.Point(161, 70);
			this.label17.Name = "label17";
			this.label17.Size = new System.Drawing.Size(25, 15);
			this.label17.TabIndex = 2;
			this.label17.Text = "ST";
			// 
			// label16
			// 
			this.label16.Location = new System.Drawing.Point(161, 50);
			this.label16.Name = "label16";
			this.label16.Size = new System.Drawing.Size(25, 15);
			this.label16.TabIndex = 1;
			this.label16.Text = "CO";
			// 
			// label15
			// 
			this.label15.Location = new System.Drawing.Point(161, 30);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(25, 15);
			this.label15.TabIndex = 0;
			this.label15.Text = "LV";
			// 
			// txtWeight
			// 
			this.txtWeight.Location = new System.Drawing.Point(187, 86);
			this.txtWeight.Name = "txtWeight";
			this.txtWeight.Size = new System.Drawing.Size(60, 20);
			this.txtWeight.TabIndex = 17;
			this.txtWeight.Leave += new System.EventHandler(this.txtWeight_Leave);
			// 
			// txtStyle
			// 
			this.txtStyle.Location = new System.Drawing.Point(187, 66);
			this.txtStyle.Name = "txtStyle";
			this.txtStyle.Size = new System.Drawing.Size(60, 20);
			this.txtStyle.TabIndex = 16;
			this.txtStyle.Leave += new System.EventHandler(this.txtStyle_Leave);
			// 
			// txtHeight
			// 
			this.txtHeight.Location = new System.Drawing.Point(187, 126);
			this.txtHeight.Name = "txtHeight";
			this.txtHeight.Size = new System.Drawing.Size(31, 20);
			this.txtHeight.TabIndex = 19;
			this.txtHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtHeight.Validated += new System.EventHandler(this.txtHeight_Validated);
			this.txtHeight.Leave += new System.EventHandler(this.txtHeight_Leave);
			// 
			// txtFont
			// 
			this.txtFont.Location = new System.Drawing.Point(187, 106);
			this.txtFont.Name = "txtFont";
			this.txtFont.Size = new System.Drawing.Size(21, 20);
			this.txtFont.TabIndex = 18;
			this.txtFont.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.txtFont.Validated += new System.EventHandler(this.txtFont_Validated);
			this.txtFont.Leave += new System.EventHandler(this.txtFont_Leave);
			// 
			// lblHeight
			// 
			this.lblHeight.Location = new System.Drawing.Point(142, 130);
			this.lblHeight.Name = "lblHeight";
			this.lblHeight.Size = new System.Drawing.Size(37, 17);
			this.lblHeight.TabIndex = 1;
			this.lblHeight.Text = "Height";
			this.lblHeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblFont
			// 
			this.lblFont.Location = new System.Drawing.Point(142, 106);
			this.lblFont.Name = "lblFont";
			this.lblFont.Size = new System.Drawing.Size(37, 17);
			this.lblFont.TabIndex = 0;
			this.lblFont.Text = "Font #";
			this.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label35
			// 
			this.label35.Location = new System.Drawing.Point(10, 10);
			this.label35.Name = "label35";
			this.label35.Size = new System.Drawing.Size(100, 23);
			this.label35.TabIndex = 26;
			this.label35.Text = "Element Criteria";
			// 
			// PlaceXSCells
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(307, 200);
			this.Controls.Add(this.tabControlXSCells);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.Menu = this.mainMenu;
			this.MinimizeBox = false;
			this.Name = "PlaceXSCells";
			this.ShowInTaskbar = false;
			this.Text = "PELTELIN Cross Section Reports - PlaceXSCells";
			this.Deactivate += new System.EventHandler(this.PlaceXSCells_Deactivate);
			this.Load += new System.EventHandler(this.PlaceXSCells_Load);
			this.Activated += new System.EventHandler(this.PlaceXSCells_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.PlaceXSCells_Closing);
			this.tabControlXSCells.ResumeLayout(false);
			this.tabPageChainInfo.ResumeLayout(false);
			this.tabPageChainInfo.PerformLayout();
			this.groupBoxOffset.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetRight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetLeft)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRatio)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownStationIncrement)).EndInit();
			this.tabPageSearchInfo.ResumeLayout(false);
			this.groupBoxSearchGrid.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridRowSpacing)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridColSpacing)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridRowCount)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownGridColCount)).EndInit();
			this.tabPageSymbology.ResumeLayout(false);
			this.tabPageSymbology.PerformLayout();
			this.ResumeLayout(false);

		}
#endregion
	}
}
