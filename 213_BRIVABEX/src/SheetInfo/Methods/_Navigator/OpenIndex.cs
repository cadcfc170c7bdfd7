/*
 * Turns a sheet index XML document into rows of three linked DataSet tables: one per design file,
 * one per model in it, and one per sheet in each model. Version1, Version2 and Version3 all run
 * the same LoadXml loop and differ only in which SetSheetColumnsVersionN method maps each sheet
 * node's fields. For each model, LoadXml first collects the distinct sorted plot corner
 * coordinates of its sheets. Each sheet row then reads that list back to get its grid position and
 * sheet set position from App.SheetInfo. Any exception in the loop ends the load with a message
 * box, and rows already added stay in the tables.
 */
using System;
using System.Collections;
using System.Data;
using System.Xml;

using BRIVABEX.Helpers;
using BRIVABEX.Dialogs;

namespace BRIVABEX.SheetInfo.Methods._Navigator
{
	/// <summary>
	/// Holds no state of its own beyond the Application reference, so one instance can reload any
	/// number of documents.
	/// </summary>
	internal class OpenIndex
	{
		/// <summary>
		/// Shared entry point for everything outside this class: the progress dialog owner, the
		/// project root folder, sheet numbering and positioning, component names in settings, and
		/// the field string builder.
		/// </summary>
		internal Application App;

		internal OpenIndex(Application app)
		{
			App = app;
		}

		/// <summary>
		/// Each public entry point fixes the index schema version; the number only selects the
		/// per-sheet column mapper inside LoadXml.
		/// </summary>
		internal void Version1(DataSet ds, XmlDocument xmldoc)
		{
			LoadXml(ds, xmldoc, 1);
		}
		internal void Version2(DataSet ds, XmlDocument xmldoc)
		{
			LoadXml(ds, xmldoc, 2);
		}
		internal void Version3(DataSet ds, XmlDocument xmldoc)
		{
			LoadXml(ds, xmldoc, 3);
		}
		/// <summary>
		/// Linear scan with exact double equality, so 10.0 and 10.0000001 are both kept; every item
		/// must be a boxed double or the cast throws.
		/// </summary>
		private void AddToArrayListUniqueDouble(ArrayList array_list, double new_value)
		{
			double item_value;
			foreach (object item in array_list)
			{
				item_value = (double)item;
				if (item_value == new_value)
				{
					return;
				}
			}
			array_list.Add(new_value);
		}
		/// <summary>
		/// Joins the trimmed ToString of each item, putting the delimiter only between items: [10,
		/// 20.5] with "," gives "10,20.5", and an empty list gives "".
		/// </summary>
		private string ArrayListToDelimetedString(ArrayList array_list, string delimeter)
		{
			string s = "";
			foreach (object item in array_list)
			{
				if (s.Length > 0)
				{
					s += delimeter;
				}

				s += item.ToString().Trim();
			}
			return s;
		}
		/// <summary>
		/// Must run before the sheet rows of the model are built, because each sheet reads
		/// SheetXPoints and SheetYPoints back from the model row to find its position.
		/// </summary>
		private void SetModelSheetPoints(DataRow model_row, XmlNodeList sheet_nodes)
		{
			// set the unique list of X and Y for all of the sheets in the model
			// the assumption here is that every sheet has been arranged in
			// some type of regular row and column format
			string plotPoint1XPath = "./SheetLocation/Plot/Shape/Point[@order='1']";
			// A sheet with no first plot point contributes the default 0 to both lists.
			ArrayList sheetXList = new ArrayList();
			ArrayList sheetYList = new ArrayList();
			double pp1x, pp1y;
			foreach (XmlNode sheet_node in sheet_nodes)
			{
				pp1x = XmlHelper.GetAttributeValueAsDouble(sheet_node, plotPoint1XPath, "x", 0);
				pp1y = XmlHelper.GetAttributeValueAsDouble(sheet_node, plotPoint1XPath, "y", 0);
				AddToArrayListUniqueDouble(sheetXList, pp1x);
				AddToArrayListUniqueDouble(sheetYList, pp1y);
			}

			// Sorting runs after the duplicates are removed, so three sheets at x = 100, 0, 100
			// yield the list 0,100.
			sheetXList.Sort();
			sheetYList.Sort();

			
			// An empty sheet list still writes "" to both columns rather than leaving them unset.
			model_row["SheetXPoints"] = ArrayListToDelimetedString(sheetXList, ",");
			model_row["SheetYPoints"] = ArrayListToDelimetedString(sheetYList, ",");
		}
		/// <summary>
		/// Fills the tables in parent-to-child order so each child row can copy its parent row's ID
		/// before being added. The progress dialog is closed after the try and catch, so it also
		/// closes after a failed load.
		/// </summary>
		private void LoadXml(DataSet ds, XmlDocument xmldoc, int version_number)
		{
			ProgressDialog pd = new ProgressDialog(App, "Loading...");
			pd.Show();
			
			try
			{
				DataTable dgnMetadata = ds.Tables["DgnMetadata"];
				DataTable modelMetadata = ds.Tables["ModelMetadata"];
				DataTable sheetMetadata = ds.Tables["SheetMetadata"];

				// clear out existing tables
				sheetMetadata.Rows.Clear();			
				// Rows are cleared child tables first, so no sheet row is left pointing at a model
				// or dgn row that is already gone.
				modelMetadata.Rows.Clear();
				dgnMetadata.Rows.Clear();
				
				XmlNodeList dgnNodes = xmldoc.SelectNodes("/KeySheetFiles/DgnMetadata");

				// progress bar
				if (dgnNodes.Count > 0)
				{
					// The bar advances once per dgn node, so a range of 0 to Count - 1 fits the
					// number of increments; an empty document still gets a valid 0 to 1 range.
					pd.SetProgressBarRange(0, dgnNodes.Count - 1);
				}
				else
				{
					pd.SetProgressBarRange(0, 1);
				}

				foreach(XmlNode dgnNode in dgnNodes)
				{
					// create new dgn row
					DataRow dgnRow = dgnMetadata.NewRow();	
					
					// progress bar update
					pd.IncrementProgressBar();
					
					// FileLocation/FilePath becomes Filename					
					string fileName = XmlHelper.GetInnerText(dgnNode, "./FileLocation/FilePath");
					// Filename keeps the cleaned path with its original forward slashes, while the
					// copy below is rewritten only to test the file on disk.
					string relPath = CleanRelativePath(fileName);
					dgnRow["Filename"] = relPath;
					// test for the existence of the relative path below the project root folder
					relPath = relPath.Replace(@"/", @"\");
					if (relPath[0] != '\\')
					{
						relPath = @"\" + relPath;
					}

					// need to get diskfile.file_format here
					string fileFormat = XmlHelper.GetInnerText(dgnNode, "./FileFormat");
					dgnRow["FileFormat"] = fileFormat;

					// fullPath is also passed to GetSheetSetDgnOrder for every sheet of this file,
					// not just used for the FileExists flag.
					string fullPath = App.MainForm.NavigatorRootProjectFolder + relPath;
					dgnRow["FileExists"] = System.IO.File.Exists(fullPath);

					string fileStamp = XmlHelper.GetAttributeValue(dgnNode, "stamp");
					dgnRow["FileStamp"] = fileStamp;						

					dgnMetadata.Rows.Add(dgnRow);

					// set all the model data
					XmlNodeList modelNodes = dgnNode.SelectNodes("./Models/Model");
					foreach (XmlNode modelNode in modelNodes)
					{
						DataRow modelRow = modelMetadata.NewRow();
						// The dgn row was added to its table just above, so the ID copied here is
						// the one that row holds in the table.
						modelRow["Dgn_ID"] = dgnRow["ID"];
						string modelName = XmlHelper.GetAttributeValue(modelNode, "name");
						modelRow["ModelName"] = modelName;

						string modelGlobalOrigin = XmlHelper.GetInnerText(modelNode, "./GlobalOrigin");
						modelRow["GlobalOrigin"] = modelGlobalOrigin;

						string modelUnit = XmlHelper.GetInnerText(modelNode, "./WorkingUnits");
						modelRow["WorkingUnits"] = modelUnit;

						string sheetNumberReferences = XmlHelper.GetInnerText(modelNode, "./SheetNumberReferences");
						modelRow["SheetNumberReferences"] = sheetNumberReferences;

						// get the sheets for this iteration into a NodeList
						XmlNodeList sheetNodes = dgnNode.SelectNodes("./SheetMetadata[@model=" + XmlHelper.CleanXpath(modelName) + "]");

						// The sheet nodes are matched by their model attribute, with the model
						// name passed through XmlHelper.CleanXpath before it goes into the
						// predicate; the same node list feeds both the point summary and the sheet
						// loop below.
						SetModelSheetPoints(modelRow, sheetNodes);

						modelMetadata.Rows.Add(modelRow);

						// now get all of the sheets associated with that model
						foreach (XmlNode sheetNode in sheetNodes)
						{
							DataRow sheetRow = sheetMetadata.NewRow();
							sheetRow["Dgn_ID"] = dgnRow["ID"];
							sheetRow["Model_ID"] = modelRow["ID"];
							// Every loaded sheet starts unselected for revision, whatever the file
							// says.
							sheetRow["SelectedForRevision"] = false;

							// set the sheet column information
							if (version_number == 1)
							{
								// Exactly one mapper runs for versions 1 to 3. Any other number
								// leaves the version-specific columns, SheetNumber included, at
								// their defaults.
								SetSheetColumnsVersion1(sheetRow, sheetNode);
							}
							if (version_number == 2)
							{
								SetSheetColumnsVersion2(sheetRow, sheetNode);
							}
							if (version_number == 3)
							{
								SetSheetColumnsVersion3(sheetRow, sheetNode);
							}

							// set the points columns
							SetSheetRowColumn(sheetRow, "PlotPoint1X", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='1']", "x");
							SetSheetRowColumn(sheetRow, "PlotPoint1Y", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='1']", "y");
							SetSheetRowColumn(sheetRow, "PlotPoint1Z", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='1']", "z");
							SetSheetRowColumn(sheetRow, "PlotPoint2X", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='2']", "x");
							SetSheetRowColumn(sheetRow, "PlotPoint2Y", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='2']", "y");
							SetSheetRowColumn(sheetRow, "PlotPoint2Z", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='2']", "z");
							SetSheetRowColumn(sheetRow, "PlotPoint3X", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='3']", "x");
							SetSheetRowColumn(sheetRow, "PlotPoint3Y", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='3']", "y");
							SetSheetRowColumn(sheetRow, "PlotPoint3Z", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='3']", "z");
							SetSheetRowColumn(sheetRow, "PlotPoint4X", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='4']", "x");
							SetSheetRowColumn(sheetRow, "PlotPoint4Y", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='4']", "y");
							SetSheetRowColumn(sheetRow, "PlotPoint4Z", sheetNode, "./SheetLocation/Plot/Shape/Point[@order='4']", "z");

							SetSheetRowColumn(sheetRow, "StatePlanePoint1X", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='1']", "x");
							SetSheetRowColumn(sheetRow, "StatePlanePoint1Y", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='1']", "y");
							SetSheetRowColumn(sheetRow, "StatePlanePoint1Z", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='1']", "z");
							SetSheetRowColumn(sheetRow, "StatePlanePoint2X", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='2']", "x");
							SetSheetRowColumn(sheetRow, "StatePlanePoint2Y", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='2']", "y");
							SetSheetRowColumn(sheetRow, "StatePlanePoint2Z", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='2']", "z");
							SetSheetRowColumn(sheetRow, "StatePlanePoint3X", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='3']", "x");
							SetSheetRowColumn(sheetRow, "StatePlanePoint3Y", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='3']", "y");
							SetSheetRowColumn(sheetRow, "StatePlanePoint3Z", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='3']", "z");
							SetSheetRowColumn(sheetRow, "StatePlanePoint4X", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='4']", "x");
							SetSheetRowColumn(sheetRow, "StatePlanePoint4Y", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='4']", "y");
							SetSheetRowColumn(sheetRow, "StatePlanePoint4Z", sheetNode, "./SheetLocation/StatePlane/Shape/Point[@order='4']", "z");

							// now that we have the model columns sheetXPoints and sheetYPoints measure our pp1x & y
							// First get model array
							string modelXPoints = modelRow["SheetXPoints"].ToString();							
							// These are the comma-joined sorted lists written by
							// SetModelSheetPoints for this same model.
							string modelYPoints = modelRow["SheetYPoints"].ToString();
							string plotPoint1XPath = "./SheetLocation/Plot/Shape/Point[@order='1']";
							string sheetPlotPoint1X = XmlHelper.GetAttributeValue(sheetNode, plotPoint1XPath, "x").Trim();
							string sheetPlotPoint1Y = XmlHelper.GetAttributeValue(sheetNode, plotPoint1XPath, "y").Trim();
							int sheetPosition = App.SheetInfo.GetSheetPosition(modelXPoints, modelYPoints, sheetPlotPoint1X, sheetPlotPoint1Y, 1);
							string sheetSetSheetNumber = sheetRow["SheetNumber"].ToString();
							int sheetSetComponentID;	// this gets returned via reference
							string printOrder;			// this gets returned via reference
							string sheetSetDgnOrder = App.SheetInfo.GetSheetSetDgnOrder(sheetSetSheetNumber, fullPath, out sheetSetComponentID, out printOrder);
							// SheetSetPosition is the concatenation of sheetSetDgnOrder and sheetPosition
							string sheetSetPosition = String.Format("{0}.{1:000}", sheetSetDgnOrder, sheetPosition);
							// SheetSetPosition joins the dgn order and a zero-padded sheet
							// position: a dgn order of "3" with position 7 gives "3.007". The
							// padding is a minimum of three digits, so position 1234 gives
							// "3.1234".
							sheetRow["DgnPosition"] = sheetSetDgnOrder;
							sheetRow["SheetPosition"] = sheetPosition;
							sheetRow["SheetSetPosition"] = sheetSetPosition;
							sheetRow["SheetSetComponentID"] = sheetSetComponentID;
							App.SheetInfo.SetSheetPrintOrder(sheetRow, printOrder);

							// Setup Fields
						    sheetRow["OriginalFieldString"] = App.Navigator.BuildDataSet.GetSheetRowFieldString(sheetRow);
							
							// OriginalFieldString is built only after every column, positions and
							// print order included, has been set, so the row is added in its final
							// state.
							sheetMetadata.Rows.Add(sheetRow);
						}
					}
				}
			}
			catch(Exception ex)
			{
				// Only the exception text is shown; the load stops at the failing node, and the
				// tables keep every row added before it.
				App.ShowMessageBox("Invalid index file.\n\n" + ex.Message);
			}
			
			// Runs on both the success path and the failure path, since the catch above handles
			// every Exception.
			pd.Close();
		}
		/// <summary>
		/// Maps the version 1 layout, where fields sit under Sheet, ProjectLocation, Description
		/// and Category. A missing node makes SelectSingleNode return null, and the empty catch
		/// then stops the mapping at that point, leaving the remaining columns unset.
		/// </summary>
		private void SetSheetColumnsVersion1(DataRow sheet_row, XmlNode sheet_node)
		{
			try
			{
				SetSheetRowColumn(sheet_row, "SheetNumber", sheet_node, "./Sheet/Number");
				SetSheetRowColumn(sheet_row, "OriginalSheetNumber", sheet_node, "./Sheet/Number");
				sheet_row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_row["SheetNumber"].ToString());
				SetSheetRowColumn(sheet_row, "StateRoadNumber", sheet_node, "./ProjectLocation/StateRoadNumber");
				sheet_row["SheetType"] = "";
				SetSheetRowColumn(sheet_row, "County1", sheet_node, "./ProjectLocation/County/Name");
				sheet_row["County2"] = "";
				SetSheetRowColumn(sheet_row, "FPI1", sheet_node, "./ProjectLocation/County/Number");
				sheet_row["FPI2"] = "";

				string singleLine = "";
				string descriptionLine1 = "";
				string descriptionLine2 = "";
				singleLine = sheet_node.SelectSingleNode("./Description/Single").InnerText;
				singleLine = singleLine.Trim();
				if (singleLine.Length <= 0)
				{
					descriptionLine1 = sheet_node.SelectSingleNode("./Description/Multiple/Line1").InnerText;
					descriptionLine2 = sheet_node.SelectSingleNode("./Description/Multiple/Line2").InnerText;
				}
				else
				{
					descriptionLine1 = singleLine;
					descriptionLine2 = "";
				}

				sheet_row["SheetDescription1"] = descriptionLine1;
				sheet_row["SheetDescription2"] = descriptionLine2;

				// Unlike the SetSheetRowColumn calls, these direct lookups throw when the node is
				// missing, ending this mapper through the empty catch.
				string unchangedCategory = sheet_node.SelectSingleNode("./Category/Name").InnerText.Trim();
				string seq = sheet_node.SelectSingleNode("./Category/SequenceNumber").InnerText.Trim();

				// both empty? make it undefined
				if (unchangedCategory.Length <= 0 && unchangedCategory.Length <= 0)
				{
					unchangedCategory = "Undefined";
					seq = "0";
				}
				// An empty sequence number alone forces the undefined component, even when a name
				// is present: name "Roadway" with sequence "" is stored as "UNDEFINED" and "0".
				if (seq.Length <= 0)
				{
					unchangedCategory = "Undefined";
					seq = "0";
				}
				// Upper-casing comes last, so the fallback name is stored as "UNDEFINED".
				unchangedCategory = unchangedCategory.ToUpper();
				sheet_row["SheetComponent"] = unchangedCategory;
				sheet_row["SheetComponentSequence"] = seq;
			}
			catch
			{

			}
		}
		/// <summary>
		/// Maps the version 2 flat layout, where most fields are direct child elements and the
		/// descriptions are line1 and line2 attributes. Revision and sheet type are set to empty
		/// strings.
		/// </summary>
		private void SetSheetColumnsVersion2(DataRow sheet_row, XmlNode sheet_node)
		{
			try
			{
				
				// The "." path reads the model attribute on the sheet node itself.
				SetSheetRowColumn(sheet_row, "ModelName", sheet_node, ".", "model");
				SetSheetRowColumn(sheet_row, "SheetNumber", sheet_node, "./SheetNumber");
				SetSheetRowColumn(sheet_row, "OriginalSheetNumber", sheet_node, "./SheetNumber");
				sheet_row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_row["SheetNumber"].ToString());
				sheet_row["SheetRevision"] = "";
				SetSheetRowColumn(sheet_row, "ProjectDescription1", sheet_node, "./ProjectDescription", "line1");
				SetSheetRowColumn(sheet_row, "ProjectDescription2", sheet_node, "./ProjectDescription", "line2");
				SetSheetRowColumn(sheet_row, "StateRoadNumber", sheet_node, "./StateRoadNumber");
				sheet_row["SheetType"] = "";
				SetSheetRowColumn(sheet_row, "County1", sheet_node, "./County1");
				SetSheetRowColumn(sheet_row, "County2", sheet_node, "./County2");
				SetSheetRowColumn(sheet_row, "FPI1", sheet_node, "./FPI1");
				SetSheetRowColumn(sheet_row, "FPI2", sheet_node, "./FPI2");
				SetSheetRowColumn(sheet_row, "SheetDescription1", sheet_node, "./SheetDescription", "line1");
				SetSheetRowColumn(sheet_row, "SheetDescription2", sheet_node, "./SheetDescription", "line2");
				
				string unchangedCategory = sheet_node.SelectSingleNode("./SheetComponent").InnerText.Trim();
				string seq = XmlHelper.GetAttributeValue(sheet_node, "./SheetComponent", "sequence");

				// empty? make it undefined
				if (unchangedCategory.Length <= 0)
				{
					unchangedCategory = "Undefined";
					seq = "0";
				}
				// The sequence comes from an attribute, so a missing attribute or an empty one
				// both fall back to "Undefined" with sequence "0".
				if (seq.Length <= 0)
				{
					unchangedCategory = "Undefined";
					seq = "0";
				}
				unchangedCategory = unchangedCategory.ToUpper();
				sheet_row["SheetComponent"] = unchangedCategory;
				sheet_row["SheetComponentSequence"] = seq;


				// Obsolete is true only for the text "yes" in any letter case, after trimming; any
				// other text gives false.
				string obsoletetext = sheet_node.SelectSingleNode("./Obsolete").InnerText.Trim();
				if (obsoletetext.ToUpper() == "YES")
				{
					sheet_row["Obsolete"] = true;
				}
				else
				{
					sheet_row["Obsolete"] = false;
				}
                // Any letter case of "yes" is normalized to the lowercase "yes", and every other
                // value to "no", so later code sees only those two strings.
                string digsigtext = sheet_node.SelectSingleNode("./DigitalSignature").InnerText.Trim();
                if (digsigtext.ToUpper() == "YES")
                {
                    sheet_row["DigitalSignature"] ="yes";
                }
                else
                {
                    sheet_row["DigitalSignature"] = "no";
                }
			}
			catch
			{

			}
		}
		/// <summary>
		/// Maps the version 3 layout. It has the version 2 fields plus SheetRevision, PrintStyle,
		/// Plot and a component override flag. Engineering record is set to an empty string.
		/// </summary>
		private void SetSheetColumnsVersion3(DataRow sheet_row, XmlNode sheet_node)
		{
			try
			{
				// these columns have a different path between versions
				SetSheetRowColumn(sheet_row, "ModelName", sheet_node, ".", "model");
				SetSheetRowColumn(sheet_row, "SheetNumber", sheet_node, "./SheetNumber");
				SetSheetRowColumn(sheet_row, "OriginalSheetNumber", sheet_node, "./SheetNumber");
				sheet_row["SheetNumberDisplay"] = App.SheetInfo.FormatSheetNumber(sheet_row["SheetNumber"].ToString());
				SetSheetRowColumn(sheet_row, "SheetRevision", sheet_node, "./SheetRevision");
				SetSheetRowColumn(sheet_row, "ProjectDescription1", sheet_node, "./ProjectDescription", "line1");
				SetSheetRowColumn(sheet_row, "ProjectDescription2", sheet_node, "./ProjectDescription", "line2");
				SetSheetRowColumn(sheet_row, "StateRoadNumber", sheet_node, "./StateRoadNumber");
				sheet_row["SheetType"] = "";
				SetSheetRowColumn(sheet_row, "County1", sheet_node, "./County1");
				SetSheetRowColumn(sheet_row, "County2", sheet_node, "./County2");
				SetSheetRowColumn(sheet_row, "FPI1", sheet_node, "./FPI1");
				SetSheetRowColumn(sheet_row, "FPI2", sheet_node, "./FPI2");
				SetSheetRowColumn(sheet_row, "SheetDescription1", sheet_node, "./SheetDescription", "line1");
				SetSheetRowColumn(sheet_row, "SheetDescription2", sheet_node, "./SheetDescription", "line2");

				// the component name is looked up from its sequence number
				string category = sheet_node.SelectSingleNode("./SheetComponent").InnerText.Trim();
				string seq = XmlHelper.GetAttributeValue(sheet_node, "./SheetComponent", "sequence");
				// The override flag defaults to false when the attribute is missing.
				bool overrideFlag = XmlHelper.GetAttributeValueAsBool(sheet_node, "./SheetComponent", "override", false);
				// With a sequence present, the stored component name comes from App.Settings by
				// that sequence number, not from the element text.
				if (seq.Length > 0)
				{
					category = App.Settings.GetSheetComponentName(seq);
				}

				// no sequence or no name? make it unknown
				if (seq.Length <= 0 || category.Length <= 0)
				{
					// The fallback uses sequence "99" and "Unknown", and it also clears the
					// override flag, so an unresolved component is never marked as overridden.
					seq = "99";
					category = "Unknown";
					overrideFlag = false;
				}
				sheet_row["SheetComponent"] = category;
				sheet_row["SheetComponentSequence"] = seq;
				sheet_row["SheetComponentOverride"] = overrideFlag;

				// PrintStyle and DigitalSignature are copied as trimmed text, without the yes/no
				// normalization used by version 2.
				sheet_row["PrintStyle"] = sheet_node.SelectSingleNode("./PrintStyle").InnerText.Trim();
				sheet_row["DigitalSignature"] = sheet_node.SelectSingleNode("./DigitalSignature").InnerText.Trim();
				sheet_row["EngineeringRecord"] = "";


				// obsolete is a yes/not string here
				string obsoletetext = sheet_node.SelectSingleNode("./Obsolete").InnerText.Trim();
				if (obsoletetext.ToUpper() == "YES")
				{
					sheet_row["Obsolete"] = true;
				}
				else
				{
					sheet_row["Obsolete"] = false;
				}

				// plot is a yes/no string here
				string plottext = sheet_node.SelectSingleNode("./Plot").InnerText.Trim();
				// Plot follows the same rule as Obsolete: only a case-insensitive "yes" gives
				// true.
				if (plottext.ToUpper() == "YES")
				{
					sheet_row["Plot"] = true;
				}
				else
				{
					sheet_row["Plot"] = false;
				}

			}
			catch
			{

			}
		}

		/// <summary>
		/// Writes a node's inner text into a column. A missing node writes "", and a failed write,
		/// such as an unknown column name, is ignored.
		/// </summary>
		private void SetSheetRowColumn(DataRow sheet_row, string column_name, XmlNode sheet_node, string xpath)
		{
			string s = "";
			try
			{
				s = sheet_node.SelectSingleNode(xpath).InnerText;
			}
			catch
			{
			}

			// The two steps are guarded separately, so a failed read still writes the empty string
			// rather than leaving the column unset.
			try
			{
				sheet_row[column_name] = s;
			}
			catch
			{
			}
		}
		/// <summary>
		/// Attribute version of the above: it reads attribute_name from the node at xpath and
		/// follows the same empty-on-failure rules.
		/// </summary>
		private void SetSheetRowColumn(DataRow sheet_row, string column_name, XmlNode sheet_node, string xpath, string attribute_name)
		{
			string attributeValue = "";			
			try
			{
				// Any exception from XmlHelper is swallowed here, and the column then gets "".
				attributeValue = XmlHelper.GetAttributeValue(sheet_node, xpath, attribute_name);
			}
			catch
			{
			}

			try
			{
				sheet_row[column_name] = attributeValue;
			}
			catch
			{
			}
		}
		/// <summary>
		/// Drops one leading dot from a relative path: "./a.dgn" becomes "/a.dgn" and "../a.dgn"
		/// becomes "./a.dgn".
		/// </summary>
		private string CleanRelativePath(string inStr)
		{
			// Inputs of zero or one character give "", so a bare "." never reaches the substring
			// below.
			if (inStr.Length < 2)
			{
				return "";
			}
			if (inStr[0] == '.')
			{
				return inStr.Substring(1);
			}
			else
			{
				return inStr;
			}
		}
	}
}
