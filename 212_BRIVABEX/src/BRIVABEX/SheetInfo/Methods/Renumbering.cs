/*
 * Renumbers and reselects sheets in the navigator grid by editing the rows of the DataView bound
 * to it, mainly the SheetNumber and SheetNumberDisplay columns. The bulk edits follow one
 * sequence. They copy the grid's selection into each row's Selected column and clear the sort so
 * rows hold still while their keys change. They then rewrite the numbers, sort by display number
 * again, and reselect rows from Selected, because grid selection follows row index and not the
 * row. Most methods close the ProgressDialog in its own try so a failed loop does not leave it
 * open. The bool methods other than AddSheetPlaceholders always return true.
 */
namespace BRIVABEX.SheetInfo.Methods
{
	using System;
	using System.Resources;
	using System.Windows.Forms;
	using System.Data;
	using BRIVABEX.SheetInfo.ChildForms;
	using BRIVABEX.Dialogs;


	internal class Renumbering
	{
		/// <summary>
		/// Host application through which every method reaches the navigator data set, grid,
		/// SheetInfo helpers and message boxes.
		/// </summary>
		internal BRIVABEX.Application App;

		/// <summary>
		/// Chooses whether MoveSheets adds or subtracts one from the numeric part of each selected
		/// sheet number.
		/// </summary>
		internal enum MoveSheetsDirection
		{
			Add,
			Subtract
		}

		internal Renumbering(BRIVABEX.Application app)
		{
			App = app;
		}

		/// <summary>
		/// Counts selected rows across the whole bound view; if the grid or its data source cannot
		/// be reached, the exception is swallowed and the count so far, usually 0, is returned.
		/// </summary>
		internal int CountSelectedSheets()
		{
			int count = 0;
			try
			{
				DataSet ds = App.NavigatorDataSet;
				DataGrid dg = App.MainForm.NavigatorView.dataGrid1;
				DataView dv = (DataView)dg.DataSource;

				for (int i = 0; i < dv.Count; i++)
				{
					if (dg.IsSelected(i)) count++;
				}
			}
			catch { };
			return count;
		}

		/// <summary>
		/// Opens the single-sheet editor for exactly one selected sheet and the multi-sheet editor
		/// for two or more; with none it only warns.
		/// </summary>
		internal void EditSheets()
		{
			int count = CountSelectedSheets();
			if (count <= 0)
			{
				App.ShowMessageBox("No sheets selected.", "Renumbering", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			else
			{
				if (count == 1)
				{
					RenumberingEditSheet rf = new RenumberingEditSheet(App);
					App.ShowChildForm(rf);
				}
				else
				{
					RenumberingEditSheets rf = new RenumberingEditSheets(App);
					App.ShowChildForm(rf);
				}
			}
		}

		/// <summary>
		/// Unlike EditSheets, one form serves any non-empty selection.
		/// </summary>
		internal void EditSheetsPrefix()
		{
			int count = CountSelectedSheets();
			if (count <= 0)
			{
				App.ShowMessageBox("No sheets selected.", "Renumbering", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			else
			{
				RenumberingEditSheetsPrefix rf = new RenumberingEditSheetsPrefix(App);
				App.ShowChildForm(rf);
			}
		}

		/// <summary>
		/// Selects every row whose sheet number prefix equals prefix exactly, case included, and
		/// clears the rest; the grid's current row ends on the last match in display order.
		/// </summary>
		internal void SelectByPrefix(string prefix)
		{
			DataGrid dg = null;
			DataView dv = null;
			ProgressDialog pd = null;
			try
			{
				DataSet ds = App.NavigatorDataSet;
				dg = App.MainForm.NavigatorView.dataGrid1;
				dv = (DataView)dg.DataSource;

				pd = new ProgressDialog(App, "Working...");
				pd.Show();
				// Sorting first makes the indices passed to Select and UnSelect match the order
				// the grid shows.
				dv.Sort = "SheetNumberDisplay";

				// main loop
				for (int i = 0; i < dv.Count; i++)
				{
					pd.IncrementProgressBar();
					String temp = dv[i].Row["SheetNumber"].ToString();
					String prefix2 = App.SheetInfo.GetSheetNumberPrefix(temp);
					if (prefix2 == prefix)
					{
						dg.CurrentRowIndex = i;
						dg.Select(i);
					}
					else
					{
						dg.UnSelect(i);
					}
				}

				App.MainForm.NavigatorView.dataGrid1.Refresh();
			}
			catch { };
			// pd is still null if setup failed before the dialog was made; the catch covers that.
			try
			{
				pd.Close();
			}
			catch { };
		}

		/// <summary>
		/// Replaces the prefix of each selected sheet number, keeping its numeric part and suffix.
		/// If GetSheetNumberSegments splits "A-12B" into "A", "12" and "B", new prefix "C" gives
		/// "C-12B" and an empty prefix gives "12B".
		/// </summary>
		internal bool ApplySheetsPrefix(string new_prefix)
		{
			DataGrid dg = null;
			DataView dv = null;
			ProgressDialog pd = null;
			int i = 0;
			try
			{
				DataSet ds = App.NavigatorDataSet;
				dg = App.MainForm.NavigatorView.dataGrid1;
				dv = (DataView)dg.DataSource;

				int count = 0;
				try
				{
					// Selection is stored on the rows because the grid selects by index, and
					// indices change once the sort changes below.
					for (i = 0; i < dv.Count; i++)
					{
						if (dg.IsSelected(i))
						{
							dv[i].Row["Selected"] = true;
							count++;
						}
						else
						{
							dv[i].Row["Selected"] = false;
						}
					}
				}
				catch { }

				if (count <= 0)
				{
					return true;
				}

				pd = new ProgressDialog(App, "Working...");
				pd.Show();
				// Clearing the sort keeps rows in place while SheetNumberDisplay, the later sort
				// key, is rewritten; editing the sort column of a sorted view would move rows
				// mid-loop and skip or repeat some.
				dv.Sort = "";

				// main loop
				for (int j = 0; j < dv.Count; j++)
				{
					pd.IncrementProgressBar();
					bool selected = (bool)dv[j].Row["Selected"];
					if (selected)
					{
						String sheet_num = dv[j].Row["SheetNumber"].ToString();
						string prefix = "";
						string intvalue = "";
						string suffix = "";
						App.SheetInfo.GetSheetNumberSegments(sheet_num, out prefix, out intvalue, out suffix);
						sheet_num = new_prefix;
						if (sheet_num.Length > 0) sheet_num += "-";
						sheet_num += intvalue;
						sheet_num += suffix;
						dv[j].Row["SheetNumber"] = sheet_num;
						dv[j].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_num);
					}
				}
				dv.Sort = "SheetNumberDisplay";
				App.MainForm.NavigatorView.dataGrid1.Refresh();
			}
			catch { };
			// Reselects from the Selected column in the new display order, so the same sheets stay
			// highlighted.
			try
			{
				for (i = 0; i < dv.Count; i++)
				{
					if ((bool)dv[i].Row["Selected"])
					{
						dg.CurrentRowIndex = i;
						dg.Select(i);
					}
					else
					{
						dg.UnSelect(i);
					}
				}
			}
			catch { };
			try
			{
				pd.Close();
			}
			catch { };
			return true;
		}

		/// <summary>
		/// Shifts the numeric part of each selected sheet number by one, keeping prefix and suffix.
		/// An empty or unparsable number counts as 0, so Add makes it 1. A result of 0 or less
		/// drops the number: if "A-1" splits into "A" and "1", Subtract yields "A-".
		/// </summary>
		internal bool MoveSheets(MoveSheetsDirection direction)
		{
			DataGrid dg = null;
			DataView dv = null;
			ProgressDialog pd = null;
			int i = 0;
			try
			{
				DataSet ds = App.NavigatorDataSet;
				dg = App.MainForm.NavigatorView.dataGrid1;
				dv = (DataView)dg.DataSource;

				int count = 0;
				try
				{
					for (i = 0; i < dv.Count; i++)
					{
						if (dg.IsSelected(i))
						{
							dv[i].Row["Selected"] = true;
							count++;
						}
						else
						{
							dv[i].Row["Selected"] = false;
						}
					}
				}
				catch { }
				// Unlike ApplySheetsPrefix, an empty selection warns before returning.
				if (count <= 0)
				{
					App.ShowMessageBox("No sheets selected.", "Renumbering", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return true;
				}

				pd = new ProgressDialog(App, "Working...");
				pd.Show();
				dv.Sort = "";

				// main loop
				for (int j = 0; j < dv.Count; j++)
				{
					pd.IncrementProgressBar();
					bool selected = (bool)dv[j].Row["Selected"];
					if (selected)
					{
						String sheet_num = dv[j].Row["SheetNumber"].ToString();
						string prefix = "";
						string s_intvalue = "";
						string suffix = "";
						App.SheetInfo.GetSheetNumberSegments(sheet_num, out prefix, out s_intvalue, out suffix);
						int intvalue = 0;
						if (s_intvalue.Length > 0)
						{
							try
							{
								intvalue = Int32.Parse(s_intvalue);
							}
							catch { }
						}

						if (direction == MoveSheetsDirection.Add) intvalue++;
						if (direction == MoveSheetsDirection.Subtract) intvalue--;
						sheet_num = prefix;
						if (sheet_num.Length > 0) sheet_num += "-";
						if (intvalue > 0) sheet_num += intvalue.ToString();
						sheet_num += suffix;
						dv[j].Row["SheetNumber"] = sheet_num;
						dv[j].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_num);
					}
				}
				dv.Sort = "SheetNumberDisplay";
				App.MainForm.NavigatorView.dataGrid1.Refresh();
			}
			catch { };
			try
			{
				for (i = 0; i < dv.Count; i++)
				{
					if ((bool)dv[i].Row["Selected"])
					{
						dg.CurrentRowIndex = i;
						dg.Select(i);
					}
					else
					{
						dg.UnSelect(i);
					}
				}
			}
			catch { };
			try
			{
				pd.Close();
			}
			catch { };
			return true;
		}

		/// <summary>
		/// Recomputes the sheet-set place of every row, selected or not, from its sheet X/Y points
		/// and first plot point under the given ordering mode, then sorts the grid by it.
		/// DgnPosition "2" and position 7 give "2.007"; the three-digit padding keeps the string
		/// sort in numeric order for positions up to 999. Loop errors are shown, and the sort and
		/// close still run.
		/// </summary>
		internal bool ApplySheetOrdering(int sheet_ordering)
		{
			DataGrid dg = null;
			DataView dv = null;
			ProgressDialog pd = null;
			try
			{
				DataSet ds = App.NavigatorDataSet;
				dg = App.MainForm.NavigatorView.dataGrid1;
				dv = (DataView)dg.DataSource;

				pd = new ProgressDialog(App, "Working...");
				pd.Show();
				dv.Sort = "";

				// main loop
				for (int i = 0; i < dv.Count; i++)
				{
					pd.IncrementProgressBar();
					String x = dv[i].Row["SheetXPoints"].ToString().Trim();
					String y = dv[i].Row["SheetYPoints"].ToString().Trim();
					String plot_x = dv[i].Row["PlotPoint1X"].ToString().Trim();
					String plot_y = dv[i].Row["PlotPoint1Y"].ToString().Trim();
					int position = App.SheetInfo.GetSheetPosition(x, y, plot_x, plot_y, sheet_ordering);
					String dgn_position = dv[i].Row["DgnPosition"].ToString();
					dv[i].Row["SheetPosition"] = position;
					dv[i].Row["SheetSetPosition"] = dgn_position + "." + position.ToString("000");

				}
			}
			catch (Exception ex)
			{
				App.ShowExceptionBox(ex);
			};
			try
			{
				dv.Sort = "SheetSetPosition";
				App.MainForm.NavigatorView.dataGrid1.Refresh();
			}
			catch { };
			try
			{
				pd.Close();
			}
			catch { };
			return true;
		}

		/// <summary>
		/// Reads the integer before the first dot, so "2.007" gives 2; no dot, a leading dot or a
		/// non-numeric part gives 99.
		/// </summary>
		private int GetComponentIdFromSheetSetPosition(string ss_position)
		{
			int DEFAULT_COMPONENT_ID = 99;

			int id = DEFAULT_COMPONENT_ID;
			int retval = id;
			try
			{
				int idx1 = ss_position.IndexOf(".");
				if (idx1 > 0)
				{
					string s = ss_position.Substring(0, idx1);
					retval = Int32.Parse(s);
				}
			}
			catch
			{
				retval = id;
			}
			return retval;
		}

		/// <summary>
		/// A row conflicts when its number is not empty or "0" and it either has the same component
		/// id or comes from another component with the same prefix, ignoring case and outer spaces.
		/// With candidate 3 and conflicting rows numbered 3 and 4, the result is 5. An exception
		/// returns the candidate reached so far.
		/// </summary>
		private int GetNextAvailableSheetNumber(DataView dv, int current_component_id, string current_prefix, int sheetnum)
		{
			// renumbering:  check to see if the new sheet number already exists.
			// if it does, keep incrementing it until it has a unique number
			try
			{
				int component_id = -1;
				for (int i = 0; i < dv.Count; i++)
				{
					string sheet_number = dv[i].Row["SheetNumber"].ToString().Trim();
					if (sheet_number == "" || sheet_number == "0") continue;

					string ss_position = dv[i].Row["SheetSetPosition"].ToString();
					component_id = this.GetComponentIdFromSheetSetPosition(ss_position);
					if (component_id != current_component_id)
					{
						string prefix = App.SheetInfo.GetSheetNumberPrefix(sheet_number);
						prefix = prefix.Trim().ToUpper();
						current_prefix = current_prefix.Trim().ToUpper();
						if (prefix != current_prefix)
						{
							continue;
						}
					}
					int sn = App.SheetInfo.GetSheetNumber(sheet_number);
					if (sn == sheetnum)
					{
						sheetnum++;
						// -1 because the for increment runs before the next check, and earlier
						// rows must be rechecked since the new candidate may match one already
						// passed.
						i = -1; // reset the loop and start over
					}
				}
			}
			catch
			{
			}
			return sheetnum;
		}

		/// <summary>
		/// Numbers every sheet whose SheetNumber is empty or "0", in SheetSetPosition order,
		/// counting from 1 within each component and using that component's prefix. Existing
		/// numbers are kept and skipped over by GetNextAvailableSheetNumber. For sheets without a
		/// component override it also fills SheetComponent and SheetComponentSequence.
		/// </summary>
		internal bool ApplyAutoNumbers()
		{
			DataGrid dg = null;
			DataView dv = null;
			ProgressDialog pd = null;
			try
			{
				int prev_component_id = -1;
				string current_component_prefix = "";
				DataSet ds = App.NavigatorDataSet;
				dg = App.MainForm.NavigatorView.dataGrid1;
				dv = (DataView)dg.DataSource;

				pd = new ProgressDialog(App, "Working...");
				pd.Show();

				// Mark records which rows were handled; it is cleared here and again at the end so
				// no marks remain afterwards.
				this.SetAllTableRows("SheetMetadata", "Mark", false);
				dv.Sort = "SheetSetPosition";

				int sheetnum = 1;
				int i = 0;
				// The index advances only on a marked row: the first visit marks and processes the
				// row, and the next visit at the same index sees the mark and moves on.
				while (i < dv.Count)
				{
					pd.IncrementProgressBar();
					try
					{
						bool mark = (bool)dv[i].Row["Mark"];
						if (mark)
						{
							i++;
							continue;
						}
						dv[i].Row["Mark"] = true;
						String sheet_number = dv[i].Row["SheetNumber"].ToString().Trim();
						// Numbered rows are kept; continue also skips sheetnum++, so the counter
						// does not advance for them.
						if (sheet_number != "" && sheet_number != "0") continue;

						string filename = dv[i].Row["Filename"].ToString();
						string ss_position = dv[i].Row["SheetSetPosition"].ToString();
						int component_id = this.GetComponentIdFromSheetSetPosition(ss_position);
						// The leading part of SheetSetPosition is read as the component id and
						// rows are sorted by it, so a new id starts a new component: fetch its
						// prefix and restart at 1.
						if (component_id != prev_component_id)
						{
							current_component_prefix = App.SheetInfo.GetComponentPrefix(component_id);
							prev_component_id = component_id;
							sheetnum = 1;
						}

						// If prefix is "A", the candidate is 1 and a conflicting row already
						// parses to number 1, this returns 2 and the row becomes "A-2".
						sheetnum = GetNextAvailableSheetNumber(dv, prev_component_id, current_component_prefix, sheetnum);
						sheet_number = "";
						if (current_component_prefix.Length > 0)
						{
							sheet_number = current_component_prefix + "-";
						}
						sheet_number += sheetnum.ToString().Trim();
						dv[i].Row["SheetNumber"] = sheet_number;
						dv[i].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_number);
						bool SheetComponentOverride = (bool)dv[i].Row["SheetComponentOverride"];
						if (SheetComponentOverride == false)
						{
							string component = "";
							int sequence = 0;
							// "sub/a.dgn" becomes "\sub\a.dgn" and is appended to the navigator
							// root project folder.
							filename = filename.Replace("/", @"\");
							if (filename[0] != '\\')
								filename = @"\" + filename;
							filename = App.MainForm.NavigatorRootProjectFolder + filename;
							App.SheetInfo.GetSheetComponentInfo(sheet_number, filename, out sequence, out component);
							dv[i].Row["SheetComponentSequence"] = sequence.ToString();
							dv[i].Row["SheetComponent"] = component;
						}
					}
					catch
					{
					}
					// Runs after each processed row, including one that threw, so the next new
					// number starts one higher.
					sheetnum++;
				}
			}
			catch
			{
			};

			// clear the marks
			this.SetAllTableRows("SheetMetadata", "Mark", false);
			try
			{
				App.MainForm.NavigatorView.DoLayout();
			}
			catch { };
			try
			{
				pd.Close();
			}
			catch { };
			return true;
		}

		/// <summary>
		/// Sets one column to the same value in every row of a navigator table; a missing table or
		/// a row rejecting the value is ignored.
		/// </summary>
		internal void SetAllTableRows(string table_name, string column_name, bool column_value)
		{
			try
			{
				DataTable dt = App.NavigatorDataSet.Tables[table_name];
				foreach (DataRow dr in dt.Rows)
				{
					try
					{
						dr[column_name] = column_value;
					}
					catch { }
				}
			}
			catch { }
		}

		/// <summary>
		/// Renumbers selected sheets consecutively in display order from starting_sequence, keeping
		/// prefix and suffix; starting at 5 with three selected gives 5, 6 and 7. Returns true even
		/// with nothing selected.
		/// </summary>
		internal bool ApplySequence(int starting_sequence)
		{
			DataGrid dg = null;
			DataView dv = null;
			ProgressDialog pd = null;
			int i = 0;
			try
			{
				DataSet ds = App.NavigatorDataSet;

				dg = App.MainForm.NavigatorView.dataGrid1;
				dv = (DataView)dg.DataSource;
				int count1 = 0;
				try
				{
					for (i = 0; i < dv.Count; i++)
					{
						if (dg.IsSelected(i))
						{
							dv[i].Row["Selected"] = true;
							count1++;
						}
						else
						{
							dv[i].Row["Selected"] = false;
						}
					}
				}
				catch { }
				if (count1 <= 0)
				{
					return true;
				}

				pd = new ProgressDialog(App, "Working...");
				pd.Show();
				dv.Sort = "SheetNumberDisplay";
				int sequence = starting_sequence;

				for (int j = 0; j < dv.Count; j++)
				{
					pd.IncrementProgressBar();
					bool selected = (bool)dv[j].Row["Selected"];
					if (selected)
					{
						String sheet_num = dv[j].Row["SheetNumber"].ToString();
						string prefix = "";
						string s_seq2 = "";
						string suffix = "";
						App.SheetInfo.GetSheetNumberSegments(sheet_num, out prefix, out s_seq2, out suffix);
						sheet_num = prefix;
						if (sheet_num.Length > 0) sheet_num += "-";
						sheet_num += sequence.ToString();
						sheet_num += suffix;
						// SheetNumberDisplay is left for later: the view is sorted by it, so
						// changing it here would reorder rows under the loop.
						dv[j].Row["SheetNumber"] = sheet_num;
						sequence++;
					}
				}
			}
			catch { };
			try
			{
				// With the sort cleared, display values can be rewritten before sorting by them
				// again.
				dv.Sort = "";
				for (i = 0; i < dv.Count; i++)
				{
					bool selected = (bool)dv[i].Row["Selected"];
					if (selected)
					{
						String sheet_num = (String)dv[i].Row["SheetNumber"];
						dv[i].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_num);
					}
				}
				dv.Sort = "SheetNumberDisplay";
				App.MainForm.NavigatorView.dataGrid1.Refresh();
			}
			catch { };

			try
			{
				for (i = 0; i < dv.Count; i++)
				{
					if ((bool)dv[i].Row["Selected"])
					{
						dg.CurrentRowIndex = i;
						dg.Select(i);
					}
					else
					{
						dg.UnSelect(i);
					}
				}
			}
			catch { };
			try
			{
				pd.Close();
			}
			catch { };
			return true;
		}

		/// <summary>
		/// Opens a gap at the grid's current row: each sheet with the same prefix and a number at
		/// or above the current sheet's number rises by increment_amount. Current "A-5" with
		/// increment 2 turns A-5 and A-6 into A-7 and A-8 and leaves A-4 alone. Returns false when
		/// the current row has no sheet number.
		/// </summary>
		internal bool AddSheetPlaceholders(int increment_amount)
		{
			int i = 0;
			int start_div = 0;
			int counter = 0;
			String temp_str = "";
			String prefix = "";
			String s_intvalue = "";
			String suffix = "";

			DataSet ds = App.NavigatorDataSet;
			DataView dv = (DataView)App.MainForm.NavigatorView.dataGrid1.DataSource;
			i = App.MainForm.NavigatorView.dataGrid1.CurrentRowIndex;
			temp_str = dv[i].Row["SheetNumber"].ToString();
			temp_str = temp_str.Trim();

			if (temp_str.Length <= 0)
			{
				App.ShowMessageBox("\nYou must select a sheet with a defined sheet number prior to selecting OK");
				return false;
			}

			ProgressDialog pd = new ProgressDialog(App, "Working...");
			pd.Show();
			App.SheetInfo.GetSheetNumberSegments(temp_str, out prefix, out s_intvalue, out suffix);
			if (s_intvalue.Length > 0)
			{
				start_div = Int32.Parse(s_intvalue);
			}
			else
			{
				start_div = 0;
			}

			dv.Sort = "";
			pd.SetProgressBarRange(0, dv.Count - 1);
			for (int j = 0; j < dv.Count; j++)
			{
				pd.IncrementProgressBar();
				String prefix2 = "";
				String s_intvalue2 = "";
				String suffix2 = "";
				temp_str = dv[j].Row["SheetNumber"].ToString();
				App.SheetInfo.GetSheetNumberSegments(temp_str, out prefix2, out s_intvalue2, out suffix2);
				// Prefix match is exact and case-sensitive; sheets with no number count as 0, so
				// they move only when the current sheet also has none.
				if (prefix2.CompareTo(prefix) == 0)
				{
					if (prefix2.Length > 0) prefix2 += "-";
					counter = 0;
					if (s_intvalue2.Length > 0)
					{
						counter = Int32.Parse(s_intvalue2);
					}
					if (counter >= start_div)
					{
						counter = counter + increment_amount;
						temp_str = prefix2 + counter.ToString() + suffix2;
						dv[j].Row["SheetNumber"] = temp_str;
						dv[j].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(temp_str);
					}
				}
			}
			dv.Sort = "SheetNumberDisplay";

			App.MainForm.NavigatorView.dataGrid1.Refresh();
			pd.Close();
			return true;
		}

		/// <summary>
		/// Closes gaps among sheets with search_prefix from start_point up. ph_count is the next
		/// expected number and removed_count the gaps found so far; each sheet drops by
		/// removed_count. With start_point 1 and numbers 1, 2, 5, 6, at 5 the gap is 5 - 3 = 2, so
		/// 5 and 6 become 3 and 4. This relies on the display sort giving ascending numbers.
		/// </summary>
		internal void RemoveSheetPlaceholders(string search_prefix, int start_point)
		{
			int j;
			int removed_count = 0;
			int ph_count = 0;
			int i;
			int counter;
			String temp_str = "";
			String new_sheet_num = "";
			String search_prefix2 = "";
			String search_intvalue2 = "";
			String search_suffix2 = "";

			ProgressDialog pd = new ProgressDialog(App, "Working...");
			pd.Show();

			DataSet ds = App.NavigatorDataSet;
			DataView dv = (DataView)App.MainForm.NavigatorView.dataGrid1.DataSource;
			counter = start_point;
			ph_count = start_point;
			dv.Sort = "SheetNumberDisplay";
			pd.SetProgressBarRange(0, dv.Count - 1);
			for (j = 0; j < dv.Count; j++)
			{
				pd.IncrementProgressBar();
				temp_str = dv[j].Row["SheetNumber"].ToString();
				App.SheetInfo.GetSheetNumberSegments(temp_str, out search_prefix2, out search_intvalue2, out search_suffix2);
				if (search_prefix2.CompareTo(search_prefix) == 0)
				{
					new_sheet_num = "";
					counter = 0;
					if (search_intvalue2.Length >= 1)
					{
						counter = Int32.Parse(search_intvalue2);
					}
					if (counter >= start_point)
					{
						i = counter - ph_count;
						// A negative difference means a repeated or out-of-order number, and the
						// gap count stays unchanged.
						if (i >= 0)
						{
							removed_count += i;
							ph_count = counter + 1;
						}
						counter = counter - removed_count;
						if (search_prefix2.Length > 0) new_sheet_num = search_prefix2 + "-";
						new_sheet_num += counter.ToString();
						new_sheet_num += search_suffix2;
						dv[j].Row["SheetNumber"] = new_sheet_num;
						dv[j].Row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(new_sheet_num);
					}
				}
			}
			pd.Close();
		}
	}
}
