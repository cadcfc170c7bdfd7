/*
 * Hosts five settings panels in one small tool window, shows one at a time, and turns the visible
 * panel's values into a ToolSettings XML string. Each Set method hides every panel, shows one,
 * sets the caption and fits the window to that panel. InitiateCommand disables the main form and
 * its ToolSettings form and starts a command through App.StartCommand. If the command returns
 * text, it shows that text, clears App.CurrentCommand and refreshes the toolbar, then re-enables
 * both forms. GetToolSettings picks an XML builder from whichever panel is visible and, for cell
 * placement, from the panel's mode. Closing the window is cancelled and handed to the main form to
 * hide, so the instance and its panels are reused.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

using Bentley.Interop.MicroStationDGN;

using BRIVABEX.Helpers;

namespace APP.Landscape.Forms
{
	internal class ToolSettingsForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Window messages Windows sends when the user starts and finishes dragging or resizing
		/// this window. WndProc compares incoming messages against them.
		/// </summary>
		private int WM_ENTERSIZEMOVE = 0x231;
		private int WM_EXITSIZEMOVE = 0x232;

		/// <summary>
		/// Host application object. Gives access to the main form, the global XML document, message
		/// sending and command start-up.
		/// </summary>
		internal Application App;
		/// <summary>
		/// Set to true only while code fills or switches panels, then set back to false. Code that
		/// reads it can tell these programmatic changes from user input.
		/// </summary>
		internal bool SuspendEventHandling = false;
		/// <summary>
		/// Five panels created once in the constructor, all placed at the same spot. Which one is
		/// visible decides what GetToolSettings() returns.
		/// </summary>
		internal APP.Landscape.Forms.ToolSettingsControls.PlaceLinear PlaceLinearCommand;
		internal APP.Landscape.Forms.ToolSettingsControls.PlaceCell PlaceCellCommand;
		internal APP.Landscape.Forms.ToolSettingsControls.PlaceQuantityLabel PlaceQuantityLabelCommand;
		internal APP.Landscape.Forms.ToolSettingsControls.SelectTaggedElement SelectTaggedElementCommand;
		internal APP.Landscape.Forms.ToolSettingsControls.CrossHatchShapeElement CrossHatchShapeElementCommand;

		/// <summary>
		/// Cleared when a move or resize starts. When the move or resize ends, child forms are
		/// repositioned only if this is true at that moment.
		/// </summary>
		private bool BoundsChanged;

		// Required designer variable.
		private System.ComponentModel.Container components = null;

		internal ToolSettingsForm(APP.Application app)
		{
			App = app;

			InitializeComponent();

		    // Each panel is placed 1 pixel from the top-left corner and hidden. That 1-pixel
		    // margin is why the resize code adds 2 to the panel's size.
		    ToolSettingsControls.PlaceLinear placeLinear = new ToolSettingsControls.PlaceLinear();
			PlaceLinearCommand = placeLinear;
			PlaceLinearCommand.Top = 1;
			PlaceLinearCommand.Left = 1;
			PlaceLinearCommand.Visible = false;
			PlaceLinearCommand.Name = "ctrlCurrentLinearSetting";
			Controls.Add(PlaceLinearCommand);
		    ToolSettingsControls.PlaceQuantityLabel placeQuantityLabel = new ToolSettingsControls.PlaceQuantityLabel();
			PlaceQuantityLabelCommand = placeQuantityLabel;
			PlaceQuantityLabelCommand.Top = 1;
			PlaceQuantityLabelCommand.Left = 1;
			PlaceQuantityLabelCommand.Visible = false;
			PlaceQuantityLabelCommand.Name = "ctrlCurrentQuantityLabelSetting";
			Controls.Add(PlaceQuantityLabelCommand);
		    ToolSettingsControls.PlaceCell placeCell = new ToolSettingsControls.PlaceCell();
		    PlaceCellCommand = placeCell;
			PlaceCellCommand.Top = 1;
			PlaceCellCommand.Left = 1;
			PlaceCellCommand.Visible = false;
			Controls.Add(PlaceCellCommand);
		    ToolSettingsControls.SelectTaggedElement selectTaggedElement = new ToolSettingsControls.SelectTaggedElement();
		    SelectTaggedElementCommand = selectTaggedElement;
			SelectTaggedElementCommand.Top = 1;
			SelectTaggedElementCommand.Left = 1;
			SelectTaggedElementCommand.Visible = false;
			Controls.Add(SelectTaggedElementCommand);
		    ToolSettingsControls.CrossHatchShapeElement crossHatchShapeElement = new ToolSettingsControls.CrossHatchShapeElement();
		    CrossHatchShapeElementCommand = crossHatchShapeElement;
			CrossHatchShapeElementCommand.Top = 1;
			CrossHatchShapeElementCommand.Left = 1;
			CrossHatchShapeElementCommand.Visible = false;
			Controls.Add(CrossHatchShapeElementCommand);
		}

		/// <summary>
		/// Disposes the designer container, then lets the base form dispose the rest. Disposing the
		/// base form also disposes the panels added to Controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            // 
            // ToolSettingsForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(388, 65);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ToolSettingsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Tool Settings";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ToolSettingsForm_Closing);
            this.Load += new System.EventHandler(this.ToolSettingsForm_Load);

		}
		#endregion

		/// <summary>
		/// Watches the start and end of a user move or resize so that dependent windows can follow
		/// this one.
		/// </summary>
		[System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name="FullTrust")]
		protected override void WndProc(ref Message m)
		{
			if (m.Msg == WM_ENTERSIZEMOVE)
			{
				BoundsChanged = false;
			}
			if (m.Msg == WM_EXITSIZEMOVE && BoundsChanged)
			{
				// Asks the main form to reposition its child windows once the drag is finished,
				// rather than on every intermediate move.
				App.MainForm.MoveChildForms();
			}

			// Every message, including the two watched ones, still goes to the base handler, so
			// normal moving and sizing keep working.
			base.WndProc (ref m);
		}

		/// <summary>
		/// On first load, sends this window's handle to the host so it owns the window. It then
		/// fills the quantity-label panel from the QuantityNote nodes in the global XML document.
		/// </summary>
		private void ToolSettingsForm_Load(object sender, EventArgs e)
		{
			App.SendMessage("SetAppWindowOwned:" + Handle);

			XmlNodeList QuantityNoteList = App.GlobalDocument.SelectNodes("/LandscapeGlobalDocument/QuantityNotes/QuantityNote");
			if (QuantityNoteList == null)
			{
				MessageBox.Show("No Quantity Labels Defined in Global XML Document.");
				return;
			}
			// The list is loaded with the suspend flag raised, so the panel's own change events
			// can be told apart from user choices.
			SuspendEventHandling = true;
			PlaceQuantityLabelCommand.SetQuantityLabelNodes(QuantityNoteList);
			SuspendEventHandling = false;
		}

		/// <summary>
		/// Hides all five panels. Each Set method calls this first so that only the chosen panel
		/// stays visible.
		/// </summary>
		private void HideAllControls()
		{
			if (PlaceLinearCommand != null)
			{
				PlaceLinearCommand.Visible = false;
			}
			if (PlaceQuantityLabelCommand != null)
			{
				PlaceQuantityLabelCommand.Visible = false;
			}
			if (PlaceCellCommand != null)
			{
				PlaceCellCommand.Visible = false;
			}
			if (SelectTaggedElementCommand != null)
			{
				SelectTaggedElementCommand.Visible = false;
			}
			if (CrossHatchShapeElementCommand != null)
			{
				CrossHatchShapeElementCommand.Visible = false;
			}
		}


		/// <summary>
		/// Switches the window to the linear-placement panel, labels it with the group and settings
		/// names, and resizes the window to fit.
		/// </summary>
		internal void SetPlaceLinear(string group_name, string settings_name)
		{
			HideAllControls();

			Text = "Place Linear";

			PlaceLinearCommand.Visible = true;
			PlaceLinearCommand.SetSettingsLabel(group_name, settings_name);
			// The outer size is the panel size plus a 1-pixel margin on each side plus the window
			// frame. For example, a panel 60 high in a window with Height 100 and
			// ClientSize.Height 75 has a 25-pixel frame, so the new Height is 60 + 2 + 25 = 87.
			Height = PlaceLinearCommand.Height + 2 + (Height - ClientSize.Height);
			Width = PlaceLinearCommand.Width + 2 + (Width - ClientSize.Width);
		}


		/// <summary>
		/// Shows the quantity-label panel with the suspend flag raised while its visibility and the
		/// window size change.
		/// </summary>
		internal void SetPlaceQuantityLabel()
		{
			SuspendEventHandling = true;

			HideAllControls();

			Text = "Place Quantity Label";

			PlaceQuantityLabelCommand.Visible = true;
			Height = PlaceQuantityLabelCommand.Height + 2 + (Height - ClientSize.Height);
			Width = PlaceQuantityLabelCommand.Width + 2 + (Width - ClientSize.Width);

			SuspendEventHandling = false;
		}


		/// <summary>
		/// Shows the cell panel with the given library and cell already set, then fits the window
		/// through ResizePlaceCell.
		/// </summary>
		internal void SetPlaceCell(string cell_library, string cell_name)
		{
			HideAllControls();

			Text = "Place Cell";

			PlaceCellCommand.Visible = true;
			PlaceCellCommand.SetActiveCell(cell_library, cell_name);
			// Sizing is in its own internal method so that it can be redone whenever the cell
			// panel changes height.
			ResizePlaceCell();
		}


		/// <summary>
		/// Shows the tagged-element panel under a caller-chosen caption. The return command name is
		/// stored in the panel and later written as the ReturnCommand element.
		/// </summary>
		internal void SetSelectTaggedElement(string toolsettings_display_name, string return_command_name)
		{
			SuspendEventHandling = true;

			HideAllControls();

			Text = toolsettings_display_name;

			SelectTaggedElementCommand.Visible = true;
			SelectTaggedElementCommand.SetReturnCommandName(return_command_name);
			Height = SelectTaggedElementCommand.Height + 2 + (Height - ClientSize.Height);
			Width = SelectTaggedElementCommand.Width + 2 + (Width - ClientSize.Width);

			SuspendEventHandling = false;
		}


		/// <summary>
		/// Shows the pattern panel labelled with the group and settings names, then fits the window
		/// using the same frame-plus-2 rule.
		/// </summary>
		internal void SetCrossHatchShapeElement(string group_name, string settings_name)
		{
			HideAllControls();

			Text = "Pattern Shape";

			CrossHatchShapeElementCommand.Visible = true;
			CrossHatchShapeElementCommand.SetSettingsLabel(group_name, settings_name);
			Height = CrossHatchShapeElementCommand.Height + 2 + (Height - ClientSize.Height);
			Width = CrossHatchShapeElementCommand.Width + 2 + (Width - ClientSize.Width);
		}

		/// <summary>
		/// Same sizing rule as the other panels, applied to the cell panel.
		/// </summary>
		internal void ResizePlaceCell()
		{
			Height = PlaceCellCommand.Height + 2 + (Height - ClientSize.Height);
			Width = PlaceCellCommand.Width + 2 + (Width - ClientSize.Width);
		}

		/// <summary>
		/// Cancelling the close keeps the form and its panel state alive. Focus returns to the main
		/// form, and that form hides this window.
		/// </summary>
		private void ToolSettingsForm_Closing(object sender, CancelEventArgs e)
		{
			App.MainForm.Focus();
			App.MainForm.HideToolSettings();
			e.Cancel = true;
		}


		/// <summary>
		/// Starts one of six named commands; any other name does nothing. Every branch disables the
		/// main form and its ToolSettings form and re-enables them after the try/catch, so an
		/// exception still leaves both forms enabled.
		/// </summary>
		internal void InitiateCommand(string command_name)
		{
			if (command_name == "PLACE_LINEAR")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;

				try
				{
					// A non-empty returned string is shown to the user, App.CurrentCommand is
					// cleared and the toolbar is refreshed. An empty string leaves the current
					// command as it is.
					string output_string = App.StartCommand(command_name);
					if (output_string != "")
					{
						App.ShowMessageBox(output_string);
						App.CurrentCommand = "";
						App.MainForm.RefreshToolbar();
					}
				}
				catch (System.Exception myEx)
				{
					// The exception is reported in a message box and not rethrown, so control goes
					// on to re-enable the forms.
					App.ShowMessageBox("\n" +  myEx.Message);
				}

				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return;
			}

			if (command_name == "PLACE_QUANTITY_LABEL")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;

				try
				{
					// The quantity-label panel is shown before the command starts.
					App.MainForm.ToolSettings.SetPlaceQuantityLabel();
					string output_string = App.StartCommand(command_name);
					if (output_string != "")
					{
						App.ShowMessageBox(output_string);
						App.CurrentCommand = "";
						App.MainForm.RefreshToolbar();
					}
				}
				catch (System.Exception myEx)
				{
					App.ShowMessageBox("\n" +  myEx.Message);
				}

				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return;
			}

			if (command_name == "PLACE_CELL")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;

				try
				{
					// The panel's mode picks one of three command names. If the mode is none of
					// the three, no command starts and output_string stays empty, so no message
					// appears.
					string element_placement_mode = PlaceCellCommand.GetMode();
					string output_string = "";
					if (element_placement_mode == "Single")
					{
						output_string = App.StartCommand("PLACE_CELL_SINGLE");
					}
					else if (element_placement_mode == "Along Element")
					{
						output_string = App.StartCommand("PLACE_CELL_ALONG_ELEMENT");
					}
					else if (element_placement_mode == "Fill Shape")
					{
						output_string = App.StartCommand("PLACE_ARRAY_INSIDE_SHAPE");
					}
					if (output_string != "")
					{
						App.ShowMessageBox(output_string);
						App.CurrentCommand = "";
						App.MainForm.RefreshToolbar();
					}
				}
				catch (System.Exception myEx)
				{
					App.ShowMessageBox("\n" +  myEx.Message);
				}

				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return;
			}

			if (command_name == "EDIT_EXISTING_ITEM")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;

				try
				{
					// Edit and Match both start RETREIVE_ADHOC_VALUES. They differ only in the
					// caption and the return command name stored in the panel, which
					// GetSelectTaggedElementSettings writes out.
					App.MainForm.ToolSettings.SetSelectTaggedElement("Edit Existing Item", "EditExistingAdhocs");
					App.MainForm.RefreshToolbar();

					string output_string = App.StartCommand("RETREIVE_ADHOC_VALUES");
					if (output_string != "")
					{
						App.ShowMessageBox(output_string);
						App.CurrentCommand = "";
						App.MainForm.RefreshToolbar();
					}
				}
				catch (System.Exception myEx)
				{
					App.ShowMessageBox("\n" +  myEx.Message);
				}

				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return;
			}

			if (command_name == "MATCH_EXISTING_ITEM")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;

				try
				{
					// Same flow as the edit branch, with a different caption and return command
					// name.
					App.MainForm.ToolSettings.SetSelectTaggedElement("Match Existing Item", "MatchExistingItem");
					App.MainForm.RefreshToolbar();

					string output_string = App.StartCommand("RETREIVE_ADHOC_VALUES");
					if (output_string != "")
					{
						App.ShowMessageBox(output_string);
						App.CurrentCommand = "";
						App.MainForm.RefreshToolbar();
					}
				}
				catch (System.Exception myEx)
				{
					App.ShowMessageBox("\n" +  myEx.Message);
				}

				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return;
			}

			if (command_name == "CROSS_HATCH_SHAPE_ELEMENT")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;

				try
				{
					// The pattern command is started under its own name; its panel is not switched
					// here.
					string output_string = App.StartCommand(command_name);
					if (output_string != "")
					{
						App.ShowMessageBox(output_string);
						App.CurrentCommand = "";
						App.MainForm.RefreshToolbar();
					}
				}
				catch (System.Exception myEx)
				{
					App.ShowMessageBox("\n" +  myEx.Message);
				}

				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return;
			}
		}


		/// <summary>
		/// Finds the first visible panel, in a fixed order, and builds that panel's settings. If
		/// the cell panel is visible but its mode matches none of the three, the later checks run,
		/// and the result is usually an empty string.
		/// </summary>
		internal string GetToolSettings()
		{
			if (PlaceLinearCommand.Visible)
			{
				return GetToolSettings("PLACE_LINEAR");
			}
			if (PlaceQuantityLabelCommand.Visible)
			{
				return GetToolSettings("PLACE_QUANTITY_LABEL");
			}
			if (PlaceCellCommand.Visible)
			{
				if (PlaceCellCommand.GetMode() == "Single")
				{
					return GetToolSettings("PLACE_CELL_SINGLE");
				}
				else if (PlaceCellCommand.GetMode() == "Along Element")
				{
					return GetToolSettings("PLACE_CELL_ALONG_ELEMENT");
				}
				else if (PlaceCellCommand.GetMode() == "Fill Shape")
				{
					return GetToolSettings("PLACE_ARRAY_INSIDE_SHAPE");
				}
			}
			if (SelectTaggedElementCommand.Visible)
			{
				return GetToolSettings("RETREIVE_ADHOC_VALUES");
			}
			if (CrossHatchShapeElementCommand.Visible)
			{
				return GetToolSettings("CROSS_HATCH_SHAPE_ELEMENT");
			}

			return "";
		}


		/// <summary>
		/// The name is upper-cased, so "place_linear" and "PLACE_LINEAR" both reach the linear
		/// builder. An unknown name returns an empty string.
		/// </summary>
		internal string GetToolSettings(string command_name)
		{
			command_name = command_name.ToUpper();
			if (command_name == "PLACE_LINEAR")
			{
				return GetPlaceLinearSettings();
			}
			if (command_name == "PLACE_QUANTITY_LABEL")
			{
				return GetPlaceQuantityLabelSettings();
			}
			if (command_name == "PLACE_CELL_SINGLE")
			{
				return GetPlaceCellSingleSettings();
			}
			if (command_name == "PLACE_CELL_ALONG_ELEMENT")
			{
				return GetPlaceCellAlongElementSettings();
			}
			if (command_name == "RETREIVE_ADHOC_VALUES")
			{
				return GetSelectTaggedElementSettings();
			}
			if (command_name == "CROSS_HATCH_SHAPE_ELEMENT")
			{
				return GetCrossHatchShapeElementSettings();
			}
			if (command_name == "PLACE_ARRAY_INSIDE_SHAPE")
			{
				return GetPlaceArrayInsideShapeSettings();
			}
			return "";
		}


		/// <summary>
		/// Builds a ToolSettings document with an Adhocs element holding the current item's adhoc
		/// values and a Symbology element carrying level, color, weight and style attributes.
		/// </summary>
		private string GetPlaceLinearSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml("<ToolSettings></ToolSettings>");

			// Add the current adhocs
			string adhocs = App.MainForm.CurrentItemSettings.GetAdhocValues();
			XmlNode AdhocsNode = XmlHelper.CreateChildNode(ReturnDoc, "Adhocs");
			// Setting InnerXml parses the adhoc string as markup, so it must be a well-formed XML
			// fragment or XmlException is thrown.
			AdhocsNode.InnerXml = adhocs;

			XmlNode SymbologyNode =	XmlHelper.CreateChildNode(ReturnDoc, "Symbology");
			XmlHelper.AppendAttribute(SymbologyNode, "level", PlaceLinearCommand.GetActiveLevel());
			XmlHelper.AppendAttribute(SymbologyNode, "color", PlaceLinearCommand.GetActiveColor());
			XmlHelper.AppendAttribute(SymbologyNode, "weight", PlaceLinearCommand.GetActiveWeight());

			XmlHelper.AppendAttribute(SymbologyNode, "style", PlaceLinearCommand.GetActiveStyle());

			return ReturnDoc.OuterXml;
		}


		/// <summary>
		/// Writes the chosen quantity label's name, library and cell name as attributes of a single
		/// QuantityNote element.
		/// </summary>
		private string GetPlaceQuantityLabelSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml("<ToolSettings></ToolSettings>");

			XmlNode QuantityNoteNode = XmlHelper.CreateChildNode(ReturnDoc, "QuantityNote");
			XmlHelper.AppendAttribute(QuantityNoteNode, "name", PlaceQuantityLabelCommand.GetActiveLabelName());
			XmlHelper.AppendAttribute(QuantityNoteNode, "library", PlaceQuantityLabelCommand.GetActiveLabelLibrary());
			XmlHelper.AppendAttribute(QuantityNoteNode, "cellname", PlaceQuantityLabelCommand.GetActiveLabelCellName());

			return ReturnDoc.OuterXml;
		}


		/// <summary>
		/// Writes the adhocs plus cell library, name, scale and rotation as child text elements.
		/// The along-element and fill-shape builders reuse this output as their base.
		/// </summary>
		private string GetPlaceCellSingleSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml("<ToolSettings></ToolSettings>");

			// Add the current adhocs
			string adhocs = App.MainForm.CurrentItemSettings.GetAdhocValues();
			XmlNode AdhocsNode = XmlHelper.CreateChildNode(ReturnDoc, "Adhocs");
			AdhocsNode.InnerXml = adhocs;

			XmlNode CellLibraryNode = XmlHelper.CreateChildNode(ReturnDoc, "CellLibrary");
			// The "." path points at the new node itself, so the text goes straight into
			// CellLibrary.
			XmlHelper.SetInnerText(CellLibraryNode, ".", PlaceCellCommand.GetCellLibrary());
			XmlNode CellNameNode = XmlHelper.CreateChildNode(ReturnDoc, "CellName");
			XmlHelper.SetInnerText(CellNameNode, ".", PlaceCellCommand.GetCellName());
			XmlNode CellScaleNode = XmlHelper.CreateChildNode(ReturnDoc, "CellScale");
			XmlHelper.SetInnerText(CellScaleNode, ".", PlaceCellCommand.GetScale());
			XmlNode CellRotationNode = XmlHelper.CreateChildNode(ReturnDoc, "CellRotation");
			XmlHelper.SetInnerText(CellRotationNode, ".", PlaceCellCommand.GetRotation());

			return ReturnDoc.OuterXml;
		}


		/// <summary>
		/// Reparses the single-cell XML and appends offset, start, end, spacing and count. Its
		/// output is therefore a superset of the single-cell settings.
		/// </summary>
		private string GetPlaceCellAlongElementSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml(GetPlaceCellSingleSettings());

			XmlNode CellOffsetNode = XmlHelper.CreateChildNode(ReturnDoc, "CellOffset");
			XmlHelper.SetInnerText(CellOffsetNode, ".", PlaceCellCommand.GetOffset());
			XmlNode CellStartNode = XmlHelper.CreateChildNode(ReturnDoc, "CellStart");
			XmlHelper.SetInnerText(CellStartNode, ".", PlaceCellCommand.GetStart());
			XmlNode CellEndNode = XmlHelper.CreateChildNode(ReturnDoc, "CellEnd");
			XmlHelper.SetInnerText(CellEndNode, ".", PlaceCellCommand.GetEnd());
			XmlNode CellSpacingNode = XmlHelper.CreateChildNode(ReturnDoc, "CellSpacing");
			XmlHelper.SetInnerText(CellSpacingNode, ".", PlaceCellCommand.GetSpacing());
			XmlNode CellCountNode = XmlHelper.CreateChildNode(ReturnDoc, "CellCount");
			XmlHelper.SetInnerText(CellCountNode, ".", PlaceCellCommand.GetCount());

			return ReturnDoc.OuterXml;
		}


		/// <summary>
		/// Reparses the single-cell XML and appends row and column spacing for filling a shape with
		/// an array of cells.
		/// </summary>
		private string GetPlaceArrayInsideShapeSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml(GetPlaceCellSingleSettings());

			XmlNode RowSpacingNode = XmlHelper.CreateChildNode(ReturnDoc, "RowSpacing");
			XmlHelper.SetInnerText(RowSpacingNode, ".", PlaceCellCommand.GetRowSpacing());
			XmlNode ColumnSpacingNode = XmlHelper.CreateChildNode(ReturnDoc, "ColumnSpacing");
			XmlHelper.SetInnerText(ColumnSpacingNode, ".", PlaceCellCommand.GetColumnSpacing());

			return ReturnDoc.OuterXml;
		}


		/// <summary>
		/// Writes only the return command name stored by SetSelectTaggedElement.
		/// </summary>
		private string GetSelectTaggedElementSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml("<ToolSettings></ToolSettings>");

			XmlNode ReturnCommandNode = XmlHelper.CreateChildNode(ReturnDoc, "ReturnCommand");
			XmlHelper.SetInnerText(ReturnCommandNode, ".", SelectTaggedElementCommand.GetReturnCommandName());

			return ReturnDoc.OuterXml;
		}


		/// <summary>
		/// Like the linear settings but without a level attribute. It adds two hatch-line elements,
		/// each with angle and spacing, and the cell library and name taken from the pattern panel.
		/// </summary>
		private string GetCrossHatchShapeElementSettings()
		{
			XmlDocument ReturnDoc = new XmlDocument();
			ReturnDoc.LoadXml("<ToolSettings></ToolSettings>");

			// Add the current adhocs
			string adhocs = App.MainForm.CurrentItemSettings.GetAdhocValues();
			XmlNode AdhocsNode = XmlHelper.CreateChildNode(ReturnDoc, "Adhocs");
			AdhocsNode.InnerXml = adhocs;

			XmlNode SymbologyNode =	XmlHelper.CreateChildNode(ReturnDoc, "Symbology");
			XmlHelper.AppendAttribute(SymbologyNode, "color", CrossHatchShapeElementCommand.GetActiveColor());
			XmlHelper.AppendAttribute(SymbologyNode, "weight", CrossHatchShapeElementCommand.GetActiveWeight());
			XmlHelper.AppendAttribute(SymbologyNode, "style", CrossHatchShapeElementCommand.GetActiveStyle());

			XmlNode Line1Node =	XmlHelper.CreateChildNode(ReturnDoc, "Line1");
			XmlHelper.AppendAttribute(Line1Node, "angle", CrossHatchShapeElementCommand.GetLine1Angle());
			XmlHelper.AppendAttribute(Line1Node, "spacing", CrossHatchShapeElementCommand.GetLine1Spacing());

			XmlNode Line2Node =	XmlHelper.CreateChildNode(ReturnDoc, "Line2");
			XmlHelper.AppendAttribute(Line2Node, "angle", CrossHatchShapeElementCommand.GetLine2Angle());
			XmlHelper.AppendAttribute(Line2Node, "spacing", CrossHatchShapeElementCommand.GetLine2Spacing());

			XmlNode CellLibraryNode = XmlHelper.CreateChildNode(ReturnDoc, "CellLibrary");
			XmlHelper.SetInnerText(CellLibraryNode, ".", CrossHatchShapeElementCommand.GetCellLibrary());
			XmlNode CellNameNode = XmlHelper.CreateChildNode(ReturnDoc, "CellName");
			XmlHelper.SetInnerText(CellNameNode, ".", CrossHatchShapeElementCommand.GetCellName());

			return ReturnDoc.OuterXml;
		}
	}
}
