/*
 * Draws a table into the active MicroStation model through the COM Application. Cell text becomes
 * text nodes and cell borders become line elements, while GetCADHeight and GetCADWidth measure
 * text by loading it into a reusable scratch text node and reading its range. Every drawing or
 * measuring override first calls CreateMicroStation, which on its first run saves the active text
 * style and then applies the configured size, font, justification and line spacing. Finish writes
 * back the saved width, height and font, so it belongs after all drawing. DrawSheet places a
 * border cell from the configured cell library and fills its data fields, picking the target text
 * elements by the length of their data entry regions and by their vertical position.
 */
using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using System.Linq;
using TRNSport;
using System.Runtime.InteropServices;

namespace TRNSport_Microstation
{
	class TableDrawingMicrostation : TableDrawing
	{
		/// <summary>
		/// Scratch text node created once at the origin and reused by GetCADHeight and GetCADWidth;
		/// its lines are replaced on each measurement and it is never added to the model.
		/// </summary>
		TextNodeElement temporaryTextNode;
		/// <summary>
		/// Justification found in the active text style when CreateMicroStation first runs.
		/// </summary>
		MsdTextJustification prev_justification = 
			MsdTextJustification.msdTextJustificationLeftCenter;
		/// <summary>
		/// Active text height, width and font, saved by CreateMicroStation and written back by
		/// Finish.
		/// </summary>
		double prev_text_height;
		double prev_text_width;
		Font prev_text_font;
		/// <summary>
		/// Last alignment passed to SetTextAlignment, used to skip sending the same justification
		/// keyin twice in a row.
		/// </summary>
		TextAlignment prev_alignment;
		/// <summary>
		/// Set once CreateMicroStation has saved and overridden the text style, so its later calls
		/// do nothing.
		/// </summary>
		bool microStationCreated;
		Application ustn;
		MicrostationSettings Settings;

		/// <summary>
		/// Used by SetTextNodeTextLines to load the joined lines into an element descriptor, whose
		/// pointer is passed as an int taken from MdlElementDescrP.
		/// </summary>
		[DllImport("stdmdlbltin.dll", EntryPoint = "mdlText_addStringsToNodeDscr")]
		internal static extern int mdlText_addStringsToNodeDscr(int edP, string textLines);

		public TableDrawingMicrostation(Application MicroStation, MicrostationSettings settings)
			: base(settings)
		{
			Logging.NewMethod("MicroTable.cs", "TableDrawingMicrostation");
			this.ustn = MicroStation;
			this.Settings = settings;

			// Sent once at construction, before any element is placed, so the setting is in force
			// for every later drawing call.
			string cmd = "lock useannotationscale off;plotscale synch 1";
			Logging.Entry("Keyin: " + cmd);
			ustn.CadInputQueue.SendKeyin(cmd);
			
			Logging.Finished();
		}

		private void SetTextAlignment(TextAlignment align)
		{
			// Keyins are sent only when the alignment changes; an alignment outside the four cases
			// sends nothing but is still recorded at the end.
			if (align != prev_alignment)
			{
				Logging.NewMethod("MicroTable.cs", "SetTextAlignment");
				switch (align)
				{
					case TextAlignment.Middle:
						ustn.CadInputQueue.SendKeyin("active tnj cc");
						break;
					case TextAlignment.Right:
						ustn.CadInputQueue.SendKeyin("active tnj rt");
						break;
					case TextAlignment.Left:
						ustn.CadInputQueue.SendKeyin("active tnj lt");
						break;
					case TextAlignment.LeftBottom:
						ustn.CadInputQueue.SendKeyin("active tnj lb");
						break;
				}
				Logging.Finished();
			}
			prev_alignment = align;
		}
		/// <summary>
		/// The text is built twice: first at the origin only to read its range, then at the
		/// computed origin for placement. (x_pos, y_pos) is the cell's top-left corner with Y
		/// decreasing downward, as DrawLines also assumes.
		/// </summary>
		protected override void DrawText(Cell cell, TextAlignment align, double x_pos, double y_pos)
		{
			Logging.NewMethod("MicroTable.cs", "DrawText");
			CreateMicroStation();

			SetTextAlignment(align);

			TextNodeElement temp_node = GetTextNode(cell.value);
			Range3d box = temp_node.Range;

			double temp_node_height = Math.Abs(box.High.Y - box.Low.Y);
			double temp_node_height_2 = temp_node_height / 2.0;
			double cell_height = cell.Height;
			double cell_half_height = cell_height / 2.0;

			double temp_node_width = Math.Abs(box.High.X - box.Low.X);
			double temp_node_half_width = temp_node_width / 2.0;
			double cell_width = cell.Width;
			double cell_half_width = cell_width / 2.0;

			// The requested alignment shifts the reference point first: Middle moves it right by
			// half the text width and down by half its height, LeftBottom moves it down by the
			// full text height, and other values leave it as it is.
			switch (align)
			{
				case TextAlignment.Middle:
					x_pos += temp_node_half_width;
					y_pos -= temp_node_height_2;
					break;
				case TextAlignment.LeftBottom:
					y_pos -= temp_node_height;
					break;
			}

			// normally, the x_pos,y_pos (cell location) coordinate is the upper left corner of the cell
			// we use y_pos - cell_half_height + temp_node_height_2 to locate the left "center" point of the text
			// then we need to move from there to the correct alignment position
			double origin_x = x_pos;
			double origin_y = y_pos;

			// Horizontal placement follows the cell's own alignment. With x_pos 10, cell width 20,
			// text width 6 and Horizontal_Buffer 1, Left gives 10.5, Right gives 10 + (20 - 0.5 -
			// 6) = 23.5 and Middle gives 10 + (10 - 3) = 17.
			switch (cell.align)
			{
				case TextAlignment.Middle:
					origin_x = x_pos + (cell_half_width - temp_node_half_width);
					// With y_pos 50, cell height 4 and text height 2 this gives 50 - 2 + 1 = 49,
					// half a text height above the cell's middle line at 48.
					origin_y = y_pos - cell_half_height + temp_node_height_2;
					break;
				case TextAlignment.Left:
					origin_x = x_pos + cell.Horizontal_Buffer / 2.0;
					origin_y = y_pos - cell_half_height + temp_node_height_2;
					break;
				case TextAlignment.Right:
					origin_x = x_pos + (cell_width - cell.Horizontal_Buffer / 2.0 - temp_node_width);
					origin_y = y_pos - cell_half_height + temp_node_height_2;
					break;
				case TextAlignment.RightBottom:
					origin_x = x_pos + (cell_width - cell.Horizontal_Buffer / 2.0 - temp_node_width);
					origin_y = y_pos - cell_height * 2 + temp_node_height;
					break;
				default:
					origin_y = y_pos - cell_half_height + temp_node_height_2;
					break;
			}
			origin_y = y_pos - cell_half_height + temp_node_height_2;

			Point3d origin;
			origin.X = origin_x;
			origin.Y = origin_y;
			// Text is placed on the Z = 0 plane, like the lines drawn by DrawLine.
			origin.Z = 0.0f;

			temp_node = GetTextNode(cell.value, origin);

			ustn.ActiveModelReference.AddElement(temp_node);
			Logging.Finished();
		}
		protected override void DrawText(Cell cell, double x_pos, double y_pos)
		{
			Logging.NewMethod("MicroTable.cs", "DrawText");
			DrawText(cell, TextAlignment.Left, x_pos, y_pos);
			Logging.Finished();
		}
		protected override void DrawLines(Cell cell, double x_pos, double y_pos)
		{
			Logging.NewMethod("MicroTable.cs", "DrawLines");
			CreateMicroStation();

			double h = cell.Height;
			double w = cell.Width;

			// Each border side is drawn independently from its own flag; the bottom and right
			// edges are offset downward by the cell height and rightward by the width from the
			// top-left corner.
			if (cell.DrawLines.Top)
			{
				this.DrawLine(x_pos, y_pos, x_pos + w, y_pos);
			}
			if (cell.DrawLines.Bottom)
			{
				this.DrawLine(x_pos, y_pos - h, x_pos + w, y_pos - h);
			}
			if (cell.DrawLines.Left)
			{
				this.DrawLine(x_pos, y_pos, x_pos, y_pos - h);
			}
			if (cell.DrawLines.Right)
			{
				this.DrawLine(x_pos + w, y_pos, x_pos + w, y_pos - h);
			}
			Logging.Finished();
		}
		private void DrawLine(double start_x, double start_y, double end_x, double end_y)
		{
			Logging.NewMethod("MicroTable.cs", "DrawLine");
			Point3d start;
			start.X = start_x;
			start.Y = start_y;
			start.Z = 0.0f;

			Point3d end;
			end.X = end_x;
			end.Y = end_y;
			end.Z = 0.0f;

			LineElement line = ustn.CreateLineElement2(null, ref start, ref end);
			line.Color = Settings.line_color;
			// Level and line style are looked up by name in the active design file, while colour
			// and weight are taken straight from the settings.
			line.Level = ustn.ActiveDesignFile.Levels.Find(Settings.line_level);
			line.LineStyle = ustn.ActiveDesignFile.LineStyles.Find(Settings.line_style);
			line.LineWeight = Settings.line_weight;

			ustn.ActiveModelReference.AddElement(line);
			Logging.Finished();
		}

		internal override double GetCADHeight(string text)
		{
			Logging.NewMethod("MicroTable.cs", "GetCADHeight");
			double cad_height = 0.0;
			// Any exception, including one from a null text, is swallowed and the method returns
			// 0.0.
			try
			{
				CreateMicroStation();
				if (temporaryTextNode == null)
				{
					Matrix3d matrix = new Matrix3d();
					Point3d origin;
					origin.X = origin.Y = origin.Z = 0;
					temporaryTextNode = ustn.CreateTextNodeElement1(null, ref origin, ref matrix);
				}

				List<string> textLines = new List<string>();
				// Splitting on '\n' keeps empty pieces, so "A\n" becomes two lines, "A" and an
				// empty one.
				string[] lines = text.Split('\n');
				foreach (string textLine in lines)
					textLines.Add(textLine);
				SetTextNodeTextLines(ref temporaryTextNode, textLines);

				// The height is the Y extent of the node's range after its lines have been
				// replaced.
				Range3d box = temporaryTextNode.Range;
				cad_height = Math.Abs(box.High.Y - box.Low.Y);
			}
			catch
			{ }

			Logging.Finished();
			return cad_height;
		}

		internal override double GetCADWidth(string text)
		{
			Logging.NewMethod("MicroTable.cs", "GetCADWidth");
			double cad_width = 0.0;
			// Same scratch-node measurement as GetCADHeight, but it reads the X extent; a failure
			// likewise yields 0.0.
			try
			{
				CreateMicroStation();
				if (temporaryTextNode == null)
				{
					Matrix3d matrix = new Matrix3d();
					Point3d origin;
					origin.X = origin.Y = origin.Z = 0;
					temporaryTextNode = ustn.CreateTextNodeElement1(null, ref origin, ref matrix);
				}

				List<string> textLines = new List<string>();
				string[] lines = text.Split('\n');
				foreach (string textLine in lines)
					textLines.Add(textLine);
				SetTextNodeTextLines(ref temporaryTextNode, textLines);

				Range3d box = temporaryTextNode.Range;
				cad_width = Math.Abs(box.High.X - box.Low.X);
			}
			catch
			{ }

			Logging.Finished();
			return cad_width;
		}

		private void SetTextNodeTextLines(ref TextNodeElement textNodeElem, List<string> textLines)
		{
			if (textNodeElem == null)
				return;
			if (textLines == null)
				return;
			// Clearing first keeps lines from earlier measurements out of the range.
			textNodeElem.DeleteAllTextLines();
			string set = "";
			// Lines are joined with '\n', but a separator is added only once the string is
			// non-empty, so leading empty lines vanish: ["", "B"] gives "B" while ["A", "", "B"]
			// gives "A\n\nB".
			for (int i = 0; i < textLines.Count; i++)
			{
				string line = textLines[i];
				if (set != "")
					set += "\n";
				set += line;
			}
			// The explicit terminator ends the string for the native call.
			set += '\0';

			mdlText_addStringsToNodeDscr(textNodeElem.MdlElementDescrP(false), set);
		}

		/// <summary>
		/// Builds an unplaced text node at the given origin with the configured colour and a level
		/// found by name, adding one text line per '\n'-separated piece; the caller decides whether
		/// to add it to the model.
		/// </summary>
		private TextNodeElement GetTextNode(string text, Point3d origin)
		{
			Logging.NewMethod("MicroTable.cs", "GetTextNode");
			Matrix3d matrix = new Matrix3d();
			TextNodeElement temp_node = ustn.CreateTextNodeElement1(null, ref origin, ref matrix);
			temp_node.Color = Settings.text_color;
			temp_node.Level = ustn.ActiveDesignFile.Levels.Find(Settings.text_level);
			if (text.Contains('\n'))
			{
				string[] lines = text.Split('\n');
				foreach (string line in lines)
					temp_node.AddTextLine(line);
			}
			else
				temp_node.AddTextLine(text);
			Logging.Finished();
			return temp_node;
		}
		private TextNodeElement GetTextNode(string text)
		{
			Logging.NewMethod("MicroTable.cs", "GetTextNode");
			Point3d origin;
			origin.X = origin.Y = origin.Z = 0;

			TextNodeElement temp_node = GetTextNode(text, origin);
			Logging.Finished();
			return temp_node;
		}

		/// <summary>
		/// Runs once per instance, guarded by microStationCreated. It saves the user's text style before
		/// overriding it. Width and height are overridden only when positive, and a font is applied
		/// only when the name is found, TrueType first and then MicroStation fonts.
		/// </summary>
		private void CreateMicroStation()
		{
			if (microStationCreated == false)
			{
				Logging.NewMethod("MicroTable.cs", "CreateMicroStation");
				prev_text_height = ustn.ActiveSettings.TextStyle.Height;
				prev_text_width = ustn.ActiveSettings.TextStyle.Width;
				prev_justification = ustn.ActiveSettings.TextStyle.Justification;
				prev_text_font = ustn.ActiveSettings.TextStyle.Font;
				if (Settings.text_width > 0.0)
					ustn.ActiveSettings.TextStyle.Width = Settings.text_width;
				if (Settings.text_height > 0.0)
					ustn.ActiveSettings.TextStyle.Height = Settings.text_height;

				Font font = null;
				string font_name = Settings.text_font.Trim();
				if (font_name != "")
				{
					font = ustn.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeTrueType, font_name);
					if (font == null)
						font = ustn.ActiveDesignFile.Fonts.Find(MsdFontType.msdFontTypeMicroStation, font_name);
				}
				if (font != null)
					ustn.ActiveSettings.TextStyle.Font = font;

				// The justification keyin and the line-spacing command are part of the one-time
				// setup; the spacing value is the setting formatted with ToString.
				ustn.CadInputQueue.SendKeyin("active tnj lt");
				ustn.CadInputQueue.SendCommand("ACTIVE LINE SPACE " + Settings.text_line_spacing.ToString(), true);
				microStationCreated = true;
				Logging.Finished();
			}
		}
		internal override void DrawSheet(double x, double y)
		{
			Logging.NewMethod("MicroTable.cs", "DrawSheet");
			CreateMicroStation();

			Point3d start = new Point3d();
			start.X = x;
			start.Y = y;

			Point3d scale;
			scale.X = 1.0;
			scale.Y = 1.0;
			scale.Z = 1.0;

			Matrix3d matrix = ustn.Matrix3dIdentity();
			// The configured library replaces whatever was attached, so the cell lookup below
			// searches only that library; each failure is logged and nothing is placed.
			ustn.DetachCellLibrary();
			ustn.AttachCellLibrary(this.Settings.cell_library);
			if (!ustn.IsCellLibraryAttached)
			{
				Logging.Entry("Cell Library [" + this.Settings.cell_name + "] not attached");
			}
			else if (!FindCellName(this.Settings.cell_name))
			{
				Logging.Entry("Cell Name [" + this.Settings.cell_name + "] not found");
			}
			else
			{
				// The cell is placed at (x, y) with unit scale and the identity rotation.
				CellElement cell_elem = ustn.CreateCellElement2(this.Settings.cell_name, ref start, ref scale, false, ref matrix);
				if (cell_elem == null)
				{
					Logging.Entry("Cell Name [" + this.Settings.cell_name + "] not created");
				}
				else
				{
					ustn.ActiveModelReference.AddElement(cell_elem);

					// Data fields are filled only after the cell has been added to the model.
					SetDataFields(cell_elem, this.SheetSettings);
				}
			}
			Logging.Finished();
		}
		/// <summary>
		/// Matches the trimmed name against every cell in the attached library without regard to
		/// case; the scan runs to the end even after a match.
		/// </summary>
		private bool FindCellName(string cellName)
		{
			bool found = false;
			string cell_name = cellName.Trim().ToUpper();
			CellInformationEnumerator cie = ustn.GetCellInformationEnumerator(false,false);
			while (cie.MoveNext())
			{
				if (cell_name == cie.Current.Name.ToUpper())
					found = true;
			}

			return found;
		}
		private void SetDataFields(CellElement cell_elem, LabelSheet settings)
		{
			Logging.NewMethod("MicroTable.cs", "SetDataFields");
			// Nothing is changed unless the label sheet option is checked.
			if (!settings.LabelSheetChecked)
			{
				Logging.Finished();
				return;
			}
			Element elem;
			TextElement text_elem;
			TextNodeElement text_node_elem;
			DataEntryRegion dataEntry;
			ElementEnumerator ee;

			ee = cell_elem.GetSubElements();
			// Fields are identified by data entry region length: 6 for sheet number, 12 for
			// county, 14 for financial number and 7 for road number. The IDs are found before the
			// main loop because each lookup walks and resets the same enumerator, which is why the
			// Reset follows.
			long sheet_number_id = GetDatafieldElementID(ee, 6);
			long sheet_county_id = GetDatafieldElementID(ee, 12);
			long sheet_financial_id = GetDatafieldElementID(ee, 14);
			long sheet_road_id = GetDatafieldElementID(ee, 7);
			ee.Reset();
			while (ee.MoveNext())
			{
				elem = (Element)ee.Current;
				if (elem.Type == MsdElementType.msdElementTypeTextNode || elem.Type == MsdElementType.msdElementTypeText)
				{
					if (elem.Type == MsdElementType.msdElementTypeText)
					{
						text_elem = elem.AsTextElement();
						if (text_elem.DataEntryRegionsCount == 1)
						{
							dataEntry = text_elem.get_DataEntryRegion(1);

							if (text_elem.ID == sheet_number_id)
							{
								string sheetNumber1 = SheetSettings.SheetNumberPrefix + SheetSettings.NewSheetNumber;
								string sheetNumber2 = SheetSettings.SheetNumberPrefix + SheetSettings.NewSheetNumber + SheetSettings.Suffix;
								// A sheet number longer than six characters is cut so the suffix
								// still fits: prefix "S", number "12345" and suffix "AB" give
								// "S12345AB", which becomes "S123" + "AB" = "S123AB".
								if (sheetNumber2.Length > 6)
								{
									sheetNumber2 = sheetNumber1.Substring(0, 6 - SheetSettings.Suffix.Length) + SheetSettings.Suffix;
								}
								sheetNumber2 = LabelSheet.FormatString(sheetNumber2, 6);
								text_elem.Text = sheetNumber2;
								text_elem.Rewrite();
							}
							else if (text_elem.ID == sheet_road_id)
							{
								text_elem.Text = settings.RoadNumber;
								text_elem.Rewrite();
							}
							else if (text_elem.ID == sheet_county_id)
							{
								text_elem.Text = settings.County;
								text_elem.Rewrite();
							}
							else if (text_elem.ID == sheet_financial_id)
							{
								text_elem.Text = settings.FinancialNumber;
								text_elem.Rewrite();
							}
							else if (dataEntry.Length == 30 && !settings.SheetTitleMultiLine)
							{
								text_elem.Text = settings.SheetTitle1;
								text_elem.Rewrite();
							}
						} // Single Data Field
					} // Text Element
					else if (settings.SheetTitleMultiLine && elem.Type == MsdElementType.msdElementTypeTextNode)
					{
						text_node_elem = elem.AsTextNodeElement();
						if (text_node_elem.TextLinesCount == 2)
						{
							ElementEnumerator node_ee = text_node_elem.GetSubElements();
							if (node_ee != null)
							{
								Element[] e = node_ee.BuildArrayFromContents();
								if (e.Length == 2 && e[0].Type == MsdElementType.msdElementTypeText && e[1].Type == MsdElementType.msdElementTypeText)
								{
									text_elem = (TextElement)e[0];
									if (text_elem.DataEntryRegionsCount == 1)
									{
										dataEntry = text_elem.get_DataEntryRegion(1);
										if (dataEntry.Length == 24)
										{
											text_elem.Text = settings.SheetTitle1;
											text_elem.Rewrite();
										}

										text_elem = (TextElement)e[1];
										if (text_elem != null && text_elem.DataEntryRegionsCount == 1)
										{
											dataEntry = text_elem.get_DataEntryRegion(1);
											if (dataEntry.Length == 24)
											{
												text_elem.Text = settings.SheetTitle2;
												text_elem.Rewrite();
											}
										}
									}
								}
							}// null text_node
						}
					}
				}
			}
			Logging.Finished();

		}
		/// <summary>
		/// Among text elements with one data entry region of the given length, tracks up to three
		/// by smallest origin Y, with the topmost slot holding the smallest. It returns that one
		/// when fewer than three match, otherwise the middle one, and 0 when none match.
		/// </summary>
		private long GetDatafieldElementID(ElementEnumerator ee, int datafield_size)
		{
			Logging.NewMethod("MicroTable.cs", "GetDatafieldElementID");
			Element elem;
			TextElement text_elem;
			DataEntryRegion dataEntry;

			long topmost_element_id = 0;
			long middle_element_id = 0;
			long bottom_element_id = 0;
			double topmost_element_y = 0;
			double middle_element_y = 0;
			double bottom_element_y = 0;
			int count = 0;

			ee.Reset();
			while (ee.MoveNext())
			{
				elem = (Element)ee.Current;
				if (elem.Type == MsdElementType.msdElementTypeText)
				{
					text_elem = elem.AsTextElement();
					if (text_elem.DataEntryRegionsCount == 1)
					{
						dataEntry = text_elem.get_DataEntryRegion(1);
						if (dataEntry.Length == datafield_size)
						{
							Point3d origin = text_elem.Origin;
							if (count == 0)
							{
								topmost_element_id = text_elem.ID;
								topmost_element_y = origin.Y;
								count = 1;
							}
							else if (count == 1)
							{
								if (origin.Y < topmost_element_y)
								{
									middle_element_id = topmost_element_id;
									middle_element_y = topmost_element_y;
									topmost_element_id = text_elem.ID;
									topmost_element_y = origin.Y;
								}
								else
								{
									middle_element_id = text_elem.ID;
									middle_element_y = origin.Y;
								}
								count = 2;
							}
							else if (count >= 2)
							{
								// With Y values 30, 10 and 20: after two matches topmost is 10 and
								// middle is 30; 20 then takes the middle branch, leaving topmost
								// 10, middle 20 and bottom 30, so the element at 20 is returned.
								if (origin.Y < topmost_element_y)
								{
									bottom_element_y = middle_element_y;
									bottom_element_id = middle_element_id;
									middle_element_id = topmost_element_id;
									middle_element_y = topmost_element_y;
									topmost_element_id = text_elem.ID;
									topmost_element_y = origin.Y;
								}
								else if (origin.Y < middle_element_y)
								{
									bottom_element_y = middle_element_y;
									bottom_element_id = middle_element_id;
									middle_element_id = text_elem.ID;
									middle_element_y = origin.Y;
								}
								else if (origin.Y < bottom_element_y)
								{
									bottom_element_id = text_elem.ID;
									bottom_element_y = origin.Y;
								}
								count = 3;
							}
						}
					}
				}
			}

			long top_id = 0;

			if (count < 3)
				top_id = topmost_element_id;
			else
				top_id = middle_element_id;

			Logging.Finished();
			return top_id;
		}

		/// <summary>
		/// Writes back the width, height and font saved by CreateMicroStation, so it relies on that
		/// method having run first; the prev_ fields are filled only there.
		/// </summary>
		protected override void Finish()
		{
			Logging.NewMethod("MicroTable.cs", "Finish");
			ustn.ActiveSettings.TextStyle.Width = prev_text_width;
			ustn.ActiveSettings.TextStyle.Height = prev_text_height;
			ustn.ActiveSettings.TextStyle.Font = prev_text_font;
			Logging.Finished();
		}

	}
}
