using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using PELTELIN.CADD.Bentley.Connect;
using ORDGeotechnicalTools;
using ORDGeotechnicalTools.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace ORDGeotechnicalTools
{
	/// <summary>
	/// Has only static methods and no fields, so nothing is kept between calls. RemoveLabels finds
	/// what GeotechSectionLabeler placed only by level names and water cell names, not through the
	/// named groups the labeler creates.
	/// </summary>
	class SectionLabeler
	{
		// Public method to adjust named boundaries based on geotech elements
		public static void AdjustGeotechNameBoundaries()
		{
			// The dialog's only value read here is the bottom clearance text; the boundary work
			// runs only when the dialog returns OK.
			FormAdjustNamedBoundaries formAdjustNamedBoundaries = new FormAdjustNamedBoundaries();
			if (formAdjustNamedBoundaries.ShowDialog() == DialogResult.OK)
			{
				// Only lithography instances take part in the boundary test; water table instances
				// are not considered here.
				List<IDgnECInstance> lithograpyElements = GetLithograpyElements();
				if (lithograpyElements == null || lithograpyElements.Count <= 0)
				{
					MessageBox.Show("No borehole elements found in active model", "Error");
					return;
				}
				NamedBoundaryCollection namedBoundaryCollection = new NamedBoundaryCollection(Session.Instance.GetActiveDgnModel());
				if (namedBoundaryCollection == null || namedBoundaryCollection.Count() <= 0)
				{
					MessageBox.Show("No named boundaries found in active model", "Error");
					return;
				}
				Cursor.Current = Cursors.WaitCursor;
				// A 1-based counter, so the progress text reads "1 of N" up to "N of N".
				int boundaryNumber = 1;
				foreach (NamedBoundary namedBoundary in namedBoundaryCollection)
				{
					string progressMessage = "Processing names boundary " + boundaryNumber + " of " + namedBoundaryCollection.Count();
					MessageCenter.Instance.ShowMessage(MessageType.ProgressBar, progressMessage, progressMessage, MessageAlert.None);
					boundaryNumber++;
					// NaN means the boundary's graphic is not a shape; the whole intersection
					// block is then skipped, lowered stays false and the boundary is left as it
					// is.
					double bottomElevation = GetNamedBoundaryBottomElevation(namedBoundary);
					bool lowered = false;
					double bottomClearance = 5.0;
					// double.TryParse writes 0 into bottomClearance when the text is not a number,
					// so an unparseable entry gives zero clearance rather than the 5.0 set just
					// above.
					double.TryParse(formAdjustNamedBoundaries.textBoxBottomClearance.Text, out bottomClearance);
					if (!double.IsNaN(bottomElevation))
					{
						DRange3d range = default(DRange3d);
						(namedBoundary.GraphicalElement as Bentley.DgnPlatformNET.Elements.ShapeElement).CalcElementRange(out range);
						// The same shape is fetched again through the COM API by its element ID,
						// because the vertex reads and the shape creation that follow use interop
						// calls.
						ModelReference activeModelReference = Utilities.ComApp.ActiveModelReference;
						long id = (long)namedBoundary.GraphicalElement.ElementId;
						Bentley.Interop.MicroStationDGN.ShapeElement shapeElement = (Bentley.Interop.MicroStationDGN.ShapeElement)(object)activeModelReference.GetElementByID(ref id);
						// Vertices 1 and 2 are moved down and vertices 3 and 4 up by 5000 each, so
						// the test shape is the boundary stretched far above and below itself and
						// catches any borehole that crosses its plan line, whatever the borehole's
						// depth. Vertices 1 and 2 are the same pair that
						// ChangeNamedBoundaryBottomElevation treats as the bottom edge.
						Point3d vertex = shapeElement.get_Vertex(1);
						vertex.Z -= 5000.0;
						Point3d vertex2 = shapeElement.get_Vertex(2);
						vertex2.Z -= 5000.0;
						Point3d vertex3 = shapeElement.get_Vertex(3);
						vertex3.Z += 5000.0;
						Point3d vertex4 = shapeElement.get_Vertex(4);
						vertex4.Z += 5000.0;
						Point3d[] vertices = new Point3d[4] { vertex, vertex2, vertex3, vertex4 };
						Bentley.Interop.MicroStationDGN.ShapeElement extendedShape = Utilities.ComApp.CreateShapeElement1(null, ref vertices, MsdFillMode.NotFilled);
						Utilities.ComApp.ActiveModelReference.AddElement(extendedShape);
						Bentley.DgnPlatformNET.Elements.ShapeElement extendedShapeElement = (Bentley.DgnPlatformNET.Elements.ShapeElement)Session.Instance.GetActiveDgnModel().FindElementById((ElementId)extendedShape.ID64);
						foreach (IDgnECInstance boreholeElement in lithograpyElements)
						{
							if (ElementsIntersect(boreholeElement, extendedShapeElement))
							{
								// Both sides are in UORs: the clearance is scaled by UorPerMaster.
								// For example, with 1000 UORs per master unit, a borehole bottom
								// at -30000 and a clearance of 5 give a target of -35000.
								double targetElevation = GetBoreholeBottomElevation(boreholeElement) - bottomClearance * (double)Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
								// The boundary is only ever lowered, never raised. Across all
								// intersecting boreholes it ends at the lowest target. Continuing
								// the example, a boundary bottom of -25000 becomes -35000.
								if (targetElevation < bottomElevation)
								{
									bottomElevation = targetElevation;
									lowered = true;
								}
							}
						}
						namedBoundary.GraphicalElement.Dispose();
						Utilities.ComApp.ActiveModelReference.RemoveElement(extendedShape);
					}
					if (lowered)
					{
						// Converts the UOR value back to master units before it is written into
						// the COM vertex; in the example, -35000 / 1000 gives -35.
						bottomElevation /= (double)Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
						ChangeNamedBoundaryBottomElevation(namedBoundary, bottomElevation);
					}
				}
				Cursor.Current = Cursors.Default;
			}
			MessageBox.Show("Named boundaries have been adjusted");
		}

		// Get elevation of named boundary graphical element bottom
		public static double GetNamedBoundaryBottomElevation(NamedBoundary namedBoundary)
		{
			// Only elements whose type name is "shape" (any case) yield a value; every other type
			// returns NaN, which callers use to skip the boundary.
			double result = double.NaN;
			if (namedBoundary.GraphicalElement.TypeName.ToLower() == "shape")
			{
				Bentley.DgnPlatformNET.Elements.ShapeElement shapeElement = (Bentley.DgnPlatformNET.Elements.ShapeElement)(object)namedBoundary.GraphicalElement;
				DRange3d range = default(DRange3d);
				shapeElement.CalcElementRange(out range);
				// The low Z of the shape's range is its bottom, in UORs, since it comes from
				// DgnPlatformNET.
				result = range.Low.Z;
			}
			return result;
		}

		// Get elevation of borehole cone bottom
		public static double GetBoreholeBottomElevation(IDgnECInstance ecInstance)
		{
			double result = double.NaN;
			// Mirrors GetNamedBoundaryBottomElevation for borehole cones: NaN for any non-cone,
			// otherwise the range's low Z in UORs.
			if (ecInstance.Element.TypeName.ToLower() == "cone")
			{
				Bentley.DgnPlatformNET.Elements.ConeElement coneElement = (Bentley.DgnPlatformNET.Elements.ConeElement)(object)ecInstance.Element;
				DRange3d range = default(DRange3d);
				coneElement.CalcElementRange(out range);
				result = range.Low.Z;
			}
			return result;
		}

		// Change the bottom elevation of named boundaries to new elevation
		public static void ChangeNamedBoundaryBottomElevation(NamedBoundary namedBoundary, double bottomElevation)
		{
			// Boundaries whose graphic is not a shape are left unchanged, with no message.
			if (namedBoundary.GraphicalElement.TypeName.ToLower() == "shape")
			{
				// uorPerMaster is fetched here, but the elevation passed in has already been
				// converted to master units by the caller.
				double uorPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
				Bentley.DgnPlatformNET.Elements.ShapeElement shapeElement = (Bentley.DgnPlatformNET.Elements.ShapeElement)(object)namedBoundary.GraphicalElement;
				ModelReference activeModelReference = Utilities.ComApp.ActiveModelReference;
				long id = (long)shapeElement.ElementId;
				Bentley.Interop.MicroStationDGN.ShapeElement shapeElement2 = (Bentley.Interop.MicroStationDGN.ShapeElement)(object)activeModelReference.GetElementByID(ref id);
				// Only vertices 1 and 2 get the new Z; the other vertices keep theirs, so the top
				// edge of the boundary stays where it was.
				Point3d vertex = shapeElement2.get_Vertex(1);
				vertex.Z = bottomElevation;
				shapeElement2.set_Vertex(1, ref vertex);
				vertex = shapeElement2.get_Vertex(2);
				vertex.Z = bottomElevation;
				shapeElement2.set_Vertex(2, ref vertex);
				// Rewrite writes the changed COM element back to the model; without it the new
				// vertex values would not be saved.
				shapeElement2.Rewrite();
			}
		}

		// Check if two elements intersect using solid modeling
		public static bool ElementsIntersect(IDgnECInstance ecInstance, Bentley.DgnPlatformNET.Elements.ShapeElement shapeElement)
		{
			bool result = false;
			// A non-cone instance never counts as intersecting, whatever its geometry.
			if (ecInstance.Element.TypeName.ToLower() == "cone")
			{
				Bentley.DgnPlatformNET.Elements.ConeElement coneElement = (Bentley.DgnPlatformNET.Elements.ConeElement)(object)ecInstance.Element;
				// Both elements are converted to solid-kernel bodies so a true 3D boolean can be
				// run rather than a range overlap test.
				Convert1.ElementToBody(out var body, shapeElement, true, true, true);
				Convert1.ElementToBody(out var coneBody, coneElement, true, true, true);
				SolidKernelEntity[] bodies = new SolidKernelEntity[1] { coneBody };
				// A Success status from BooleanIntersect is taken as "the solids intersect"; any
				// other status falls through to false.
				if (Modify.BooleanIntersect(ref body, ref bodies, 1) == BentleyStatus.Success)
				{
					return true;
				}
			}
			return result;
		}

		// Main method to create borehole labels in geotechnical drawing models
		public static void GeotechSectionLabeler()
		{
			// Lithography and water table instances are merged into one list, lithography first,
			// so both kinds go through the same visibility test and label loop.
			List<IDgnECInstance> lithograpyElements = GetLithograpyElements();
			List<IDgnECInstance> waterTableElements = GetWaterTableElements();
			List<IDgnECInstance> boreholeElements = new List<IDgnECInstance>();
			foreach (IDgnECInstance lithographyElement in lithograpyElements)
			{
				boreholeElements.Add(lithographyElement);
			}
			foreach (IDgnECInstance waterTableElement in waterTableElements)
			{
				boreholeElements.Add(waterTableElement);
			}
			List<ModelReference> drawingModels = new List<ModelReference>();
			foreach (ModelReference model in Utilities.ComApp.ActiveDesignFile.Models)
			{
				if (model.Type == MsdModelType.Drawing)
				{
					drawingModels.Add(model);
				}
			}
			FormSheetSelector formSheetSelector = new FormSheetSelector(drawingModels);
			if (formSheetSelector.ShowDialog() != DialogResult.OK)
			{
				return;
			}
			List<ModelReference> returnSheetModels = formSheetSelector.returnSheetModels;
			foreach (ModelReference sheetModel in returnSheetModels)
			{
				List<Bentley.Interop.MicroStationDGN.Element> labelElements = new List<Bentley.Interop.MicroStationDGN.Element>();
				if (sheetModel.Type != MsdModelType.Drawing)
				{
					continue;
				}
				// Per-sheet state keyed by borehole ID, so several lithography layers and water
				// entries of the same borehole share one header label, one lowest-stratum position
				// and one water flag.
				Dictionary<string, BoreHoleLabelData> labelDataById = new Dictionary<string, BoreHoleLabelData>();
				// The sheet must be active because everything after it works on the active model
				// reference, the active settings and the fence in view 1.
				sheetModel.Activate();
				// 240 is used only when no property handler is available or it has no DesignScale
				// property; otherwise the model's design scale multiplies all text heights and
				// cell scales below.
				double scaleFactor = 240.0;
				PropertyHandler propertyHandler = Utilities.ComApp.CreatePropertyHandler(Utilities.ComApp.ActiveModelReference);
				if (propertyHandler != null && propertyHandler.SelectByAccessString("DesignScale"))
				{
					scaleFactor = (double)propertyHandler.GetValue();
				}
				// Ranges come back from ComBoreholesVisibleInModel in the COM fence element's
				// coordinates, and all label positions below are taken from them.
				Dictionary<IDgnECInstance, Range3d> visibleBoreholes = ComBoreholesVisibleInModel(boreholeElements);
				Bentley.Interop.MicroStationDGN.NamedGroupElement namedGroupElement;
				// A sheet with no visible boreholes still gets a named group, built from the empty
				// label list, before moving on.
				if (visibleBoreholes.Count <= 0)
				{
					namedGroupElement = Helper.CreateNamedGroup(labelElements, "Borehole Labels: " + DateTime.Now.ToLongTimeString());
					continue;
				}
				foreach (KeyValuePair<IDgnECInstance, Range3d> visibleBorehole in visibleBoreholes)
				{
					bool hasStratum = false;
					bool hasWaterType = false;
					Bentley.DgnPlatformNET.Elements.Element element = visibleBorehole.Key.Element;
					// Invisible elements get no labels even when the fence reported them.
					if (element.IsInvisible)
					{
						continue;
					}
					DgnModelRef dgnModelRef = element.DgnModelRef;
					DgnAttachment dgnAttachment = dgnModelRef.AsDgnAttachment();
					// Any exception while labeling one borehole is swallowed and the loop moves on
					// to the next one; labels already added for that borehole stay in the model.
					try
					{
						// An element counts as a cone either by its type name or by its .NET class
						// name containing "cone".
						if (element.TypeName.ToLower() == "cone" || element.GetType().Name.ToLower().Contains("cone"))
						{
							string stratum = string.Empty;
							string waterType = string.Empty;
							string boreholeId = string.Empty;
							// Property names are compared in lower case. An instance with a
							// stratum property is labeled as a layer, and one with a type property
							// as water.
							foreach (IECPropertyValue propertyValue in visibleBorehole.Key)
							{
								if (propertyValue.Property.Name.ToLower() == "stratum")
								{
									stratum = propertyValue.StringValue;
									hasStratum = true;
								}
								else if (propertyValue.Property.Name.ToLower() == "type")
								{
									waterType = propertyValue.StringValue;
									hasWaterType = true;
								}
								else if (propertyValue.Property.Name.ToLower() == "boreholeid")
								{
									boreholeId = propertyValue.StringValue;
								}
							}
							BoreHoleLabelData boreHoleLabelData = null;
							if (!labelDataById.ContainsKey(boreholeId))
							{
								boreHoleLabelData = new BoreHoleLabelData();
							}
							else
							{
								boreHoleLabelData = labelDataById[boreholeId];
							}
							if (hasStratum)
							{
								// Switches the active level to the configured text level, so the
								// header and stratum text below are created on it.
								string keyin = "active level " + Properties.Settings.Default.TextLevelName;
								Utilities.ComApp.CadInputQueue.SendKeyin(keyin);
								Session.Instance.GetActiveDgnModel().SaveModelSettings();
								// The header is placed once per borehole ID per sheet, at the
								// first stratum seen: centered on the range and 2.5 text heights
								// above its top. With a style height of 0.1 and scale 240, the
								// text height is 24, so the header sits 60 above the top.
								if (!boreHoleLabelData.headerLabelPlaced)
								{
									boreHoleLabelData.stratumTop = visibleBorehole.Value.High.Y;
									double textHeight = Utilities.ComApp.ActiveSettings.TextStyle.Height * scaleFactor;
									Session.Instance.GetActiveDgnModel().SaveModelSettings();
									Point3d point = new Point3d
									{
										X = visibleBorehole.Value.Low.X + (visibleBorehole.Value.High.X - visibleBorehole.Value.Low.X) / 2.0,
										Y = visibleBorehole.Value.High.Y + 2.5 * textHeight,
										Z = 0.0
									};
									// When the borehole has no ID no header text is made, but
									// headerLabelPlaced is still set, so no header is tried again
									// for that key.
									if (!string.IsNullOrEmpty(boreholeId))
									{
										Bentley.Interop.MicroStationDGN.TextElement textElement = Utilities.ComApp.CreateTextElement1(null, boreholeId, ref point, Utilities.ComApp.Matrix3dIdentity());
										textElement.TextStyle.Justification = MsdTextJustification.CenterTop;
										Utilities.ComApp.ActiveModelReference.AddElement(textElement);
										labelElements.Add((Bentley.Interop.MicroStationDGN.Element)textElement);
									}
									boreHoleLabelData.headerLabelPlaced = true;
								}
								// The stratum label goes at the center of the borehole's range in
								// X and Y.
								Point3d stratumPoint = default(Point3d);
								stratumPoint.X = visibleBorehole.Value.Low.X + (visibleBorehole.Value.High.X - visibleBorehole.Value.Low.X) / 2.0;
								stratumPoint.Y = visibleBorehole.Value.Low.Y + (visibleBorehole.Value.High.Y - visibleBorehole.Value.Low.Y) / 2.0;
								double x = stratumPoint.X;
								double low = visibleBorehole.Value.Low.Y;
								if (boreHoleLabelData.stratumBottom > visibleBorehole.Value.Low.Y)
								{
									boreHoleLabelData.stratumBottom = visibleBorehole.Value.Low.Y;
									boreHoleLabelData.stratumCenter = stratumPoint.X;
								}
								Point3d[] values = new Point3d[4]
								{
									new Point3d
									{
										X = visibleBorehole.Value.Low.X,
										Y = visibleBorehole.Value.Low.Y
									},
									new Point3d
									{
										X = visibleBorehole.Value.Low.X,
										Y = visibleBorehole.Value.High.Y
									},
									new Point3d
									{
										X = visibleBorehole.Value.High.X,
										Y = visibleBorehole.Value.High.Y
									},
									new Point3d
									{
										X = visibleBorehole.Value.High.X,
										Y = visibleBorehole.Value.Low.Y
									}
								};
								Array array = Array.CreateInstance(typeof(Point3d), values.Count());
								values.CopyTo(array, 0);
								string textStyleKeyin = "textstyle active " + Properties.Settings.Default.TextStyle;
								DgnTextStyle textStyleByName = Helper.GetTextStyleByName(Properties.Settings.Default.TextStyle);
								textStyleByName.SetProperty(TextStyleProperty.Justification, 7u);
								Session.Instance.GetActiveDgnModel().SaveModelSettings();
								// The COM active text justification is set to centre-centre just
								// before the stratum text is created, so that text is centred on
								// stratumPoint.
								Utilities.ComApp.ActiveSettings.TextStyle.Justification = MsdTextJustification.CenterCenter;
								Matrix3d matrix3dIdentity = Utilities.ComApp.Matrix3dIdentity();
								string stratumText = string.Empty;
								// An empty stratum becomes a single space, so a text element is
								// still placed for the layer.
								stratumText = ((!string.IsNullOrEmpty(stratum)) ? stratum : " ");
								Bentley.Interop.MicroStationDGN.TextElement stratumTextElement = Utilities.ComApp.CreateTextElement1(null, stratumText, ref stratumPoint, ref matrix3dIdentity);
								Utilities.ComApp.ActiveModelReference.AddElement(stratumTextElement);
								labelElements.Add((Bentley.Interop.MicroStationDGN.Element)stratumTextElement);
							}
							else if (hasWaterType)
							{
								if (boreHoleLabelData != null)
								{
									boreHoleLabelData.waterFound = true;
								}
								string keyin = "active level " + Properties.Settings.Default.TextLevelName;
								Utilities.ComApp.CadInputQueue.SendKeyin(keyin);
								Session.Instance.GetActiveDgnModel().SaveModelSettings();
								string waterDate = string.Empty;
								// Takes the date property; an empty value is skipped. A value that
								// Convert.ToDateTime cannot parse is kept as the raw string,
								// because the catch leaves waterDate unchanged.
								foreach (IECPropertyValue waterProperty in visibleBorehole.Key)
								{
									if (waterProperty.Property.Name.ToLower() == "date")
									{
										waterDate = waterProperty.StringValue;
										if (string.IsNullOrEmpty(waterDate))
										{
											continue;
										}
										try
										{
											waterDate = Convert.ToDateTime(waterDate).Date.ToShortDateString();
										}
										catch
										{
										}
									}
								}
								// The water cell sits 1 unit left of the range's left edge, at its
								// mid-height.
								Point3d cellPoint = default(Point3d);
								cellPoint.X = visibleBorehole.Value.Low.X - 1.0;
								cellPoint.Y = visibleBorehole.Value.Low.Y + (visibleBorehole.Value.High.Y - visibleBorehole.Value.Low.Y) / 2.0;
								Point3d scale = default(Point3d);
								scale.X = scaleFactor;
								scale.Y = scaleFactor;
								scale.Z = scaleFactor;
								// 0hr-WaterElev is used for every type value other than the two
								// matched below, including an empty one.
								string cellName = "0hr-WaterElev";
								if (waterType.ToLower() == "seasonalhiwater")
								{
									cellName = "SeasonHigh-WaterElev";
								}
								else if (waterType.ToLower() == "twentyfourhourwater")
								{
									cellName = "24hr-WaterElev";
								}
								// The cell library must be attached before CreateCellElement2 can
								// find the cell by name. The level switches to textgeotech, so the
								// cell and the date text after it go on that level rather than the
								// configured text level.
								Utilities.ComApp.AttachCellLibrary("geotech.cel");
								Utilities.ComApp.CadInputQueue.SendKeyin("active level textgeotech");
								Session.Instance.GetActiveDgnModel().SaveModelSettings();
								Bentley.Interop.MicroStationDGN.CellElement cellElement = Utilities.ComApp.CreateCellElement2(cellName, ref cellPoint, ref scale, true, Utilities.ComApp.Matrix3dIdentity());
								// The cell is not added to labelElements, so it is not part of the
								// named group; RemoveLabels finds it by level or by cell name.
								Utilities.ComApp.ActiveModelReference.AddElement(cellElement);
								if (!string.IsNullOrWhiteSpace(waterDate))
								{
									double textHeight = Utilities.ComApp.ActiveSettings.TextStyle.Height * scaleFactor;
									Session.Instance.GetActiveDgnModel().SaveModelSettings();
									Point3d datePoint = cellPoint;
									// The date text is placed 1.5 text heights left of the cell
									// point and right-justified, so it ends there and reads toward
									// the cell.
									datePoint.X = cellPoint.X - 1.5 * textHeight;
									Bentley.Interop.MicroStationDGN.TextElement dateTextElement = Utilities.ComApp.CreateTextElement1(null, waterDate, ref datePoint, Utilities.ComApp.Matrix3dIdentity());
									dateTextElement.TextStyle.Justification = MsdTextJustification.RightCenter;
									Utilities.ComApp.ActiveModelReference.AddElement(dateTextElement);
									labelElements.Add((Bentley.Interop.MicroStationDGN.Element)dateTextElement);
								}
							}
							// Stores the label data only on first sight of the ID; later instances
							// already update the stored object in place.
							if (boreHoleLabelData != null && !labelDataById.ContainsKey(boreholeId))
							{
								labelDataById.Add(boreholeId, boreHoleLabelData);
							}
						}
					}
					catch (Exception)
					{
					}
				}
				// After every borehole on the sheet is handled, each ID that had no water entry
				// gets a "GNE" label 1.5 text heights below its lowest stratum bottom, centered on
				// that stratum.
				foreach (KeyValuePair<string, BoreHoleLabelData> boreholeLabel in labelDataById)
				{
					if (!boreholeLabel.Value.waterFound)
					{
						double textHeight = Utilities.ComApp.ActiveSettings.TextStyle.Height * scaleFactor;
						Session.Instance.GetActiveDgnModel().SaveModelSettings();
						Point3d gnePoint;
						gnePoint.X = boreholeLabel.Value.stratumCenter;
						gnePoint.Y = boreholeLabel.Value.stratumBottom - 1.5 * textHeight;
						gnePoint.Z = 0.0;
						Bentley.Interop.MicroStationDGN.TextElement gneTextElement = Utilities.ComApp.CreateTextElement1(null, "GNE", ref gnePoint, Utilities.ComApp.Matrix3dIdentity());
						gneTextElement.TextStyle.Justification = MsdTextJustification.CenterTop;
						Utilities.ComApp.ActiveModelReference.AddElement(gneTextElement);
						labelElements.Add((Bentley.Interop.MicroStationDGN.Element)gneTextElement);
					}
				}
				// All text collected for the sheet is grouped under a name stamped with the
				// current time.
				namedGroupElement = Helper.CreateNamedGroup(labelElements, "Borehole Labels: " + DateTime.Now.ToLongTimeString());
			}
		}

		// Remove borehole labels from the selected models
		public static void RemoveLabels()
		{
			// Counts the drawing models visited, for the messages at the end.
			int modelCount = 0;
			Cursor.Current = Cursors.WaitCursor;
			List<ModelReference> drawingModels = new List<ModelReference>();
			foreach (ModelReference model in Utilities.ComApp.ActiveDesignFile.Models)
			{
				if (model.Type == MsdModelType.Drawing)
				{
					drawingModels.Add(model);
				}
			}
			FormSheetSelector formSheetSelector = new FormSheetSelector(drawingModels);
			if (formSheetSelector.ShowDialog() == DialogResult.OK)
			{
				List<ModelReference> returnSheetModels = formSheetSelector.returnSheetModels;
				foreach (ModelReference sheetModel in returnSheetModels)
				{
					string progressMessage = "Processing sheet model: " + sheetModel.Name;
					MessageCenter.Instance.ShowMessage(MessageType.ProgressBar, progressMessage, progressMessage, MessageAlert.None);
					if (sheetModel.Type != MsdModelType.Drawing)
					{
						continue;
					}
					modelCount++;
					// The scan starts from no types and adds only visible text, text nodes and
					// cell headers, so other graphics are never candidates.
					ElementScanCriteria elementScanCriteria = new ElementScanCriteriaClass();
					elementScanCriteria.ExcludeAllTypes();
					elementScanCriteria.IncludeOnlyVisible();
					elementScanCriteria.IncludeType(MsdElementType.Text);
					elementScanCriteria.IncludeType(MsdElementType.TextNode);
					elementScanCriteria.IncludeType(MsdElementType.CellHeader);
					ElementEnumerator elementEnumerator = sheetModel.Scan(elementScanCriteria);
					List<Bentley.Interop.MicroStationDGN.Element> labelElements = new List<Bentley.Interop.MicroStationDGN.Element>();
					while (elementEnumerator.MoveNext())
					{
						Bentley.Interop.MicroStationDGN.Element current = (Bentley.Interop.MicroStationDGN.Element)elementEnumerator.Current;
						// Any visible text or cell on the water_px, textgeotech or default level
						// is taken, whatever its content.
						if (current.Level != null && (current.Level.Name.ToLower() == "water_px" || current.Level.Name.ToLower() == "textgeotech" || current.Level.Name.ToLower() == "default"))
						{
							labelElements.Add((Bentley.Interop.MicroStationDGN.Element)elementEnumerator.Current);
							continue;
						}
						if (current.Type != MsdElementType.CellHeader)
						{
							continue;
						}
						try
						{
							Bentley.Interop.MicroStationDGN.CellElement cellElement = (Bentley.Interop.MicroStationDGN.CellElement)(object)current;
							// The three names are the water cells GeotechSectionLabeler places,
							// compared in lower case; a failed cast is ignored by the catch.
							if (cellElement.Name.ToLower() == "24hr-waterelev" || cellElement.Name.ToLower() == "0hr-waterelev" || cellElement.Name.ToLower() == "seasonhigh-waterelev")
							{
								labelElements.Add((Bentley.Interop.MicroStationDGN.Element)elementEnumerator.Current);
							}
						}
						catch
						{
						}
					}
					// modelCount counts the drawing models visited, whether or not anything was removed
					// from them.
					if (labelElements.Count <= 0)
					{
						continue;
					}
					// Removal starts only after the enumerator has run to its end, so the scan
					// does not walk a model that is changing under it.
					foreach (Bentley.Interop.MicroStationDGN.Element labelElement in labelElements)
					{
						sheetModel.RemoveElement(labelElement);
					}
				}
			}
			Cursor.Current = Cursors.Default;
			// The count is shown both in a dialog and in the message center.
			MessageBox.Show(modelCount + " models proccessed");
			MessageCenter.Instance.ShowMessage(MessageType.ProgressBar, modelCount + " models proccessed", modelCount + " models proccessed", MessageAlert.None);
		}

		private static Dictionary<IDgnECInstance, Range3d> NetBoreholesVisibleInModel(List<IDgnECInstance> lithograpyElements)
		{
			Dictionary<IDgnECInstance, Range3d> visibleBoreholes = new Dictionary<IDgnECInstance, Range3d>();
			Utilities.ComApp.CadInputQueue.SendCommand("fit view extended 1", false);
			Utilities.ComApp.CadInputQueue.SendCommand("place fence view 1", false);
			DgnModelRef activeDgnModelRef = Session.Instance.GetActiveDgnModelRef();
			FenceParameters fenceParameters = new FenceParameters(activeDgnModelRef, DTransform3d.Identity);
			FenceManager.InitFromActiveFence(fenceParameters, includeElements: true, includeReferences: false, FenceClipMode.None);
			ElementAgenda elementAgenda = new ElementAgenda();
			FenceManager.BuildAgenda(fenceParameters, elementAgenda, new DgnModelRef[1] { activeDgnModelRef }, false, false, false);
			List<Bentley.DgnPlatformNET.Elements.Element> cones = new List<Bentley.DgnPlatformNET.Elements.Element>();
			for (uint index = 0u; index < elementAgenda.GetCount(); index++)
			{
				Bentley.DgnPlatformNET.Elements.Element entry = elementAgenda.GetEntry(index);
				if (entry.ElementType != MSElementType.Cone)
				{
					continue;
				}
				CustomItemHost customItemHost = new CustomItemHost(entry, false);
				IList<IDgnECInstance> customItems = customItemHost.CustomItems;
				foreach (IDgnECInstance customItem in customItems)
				{
					IEnumerable<IECProperty> enumerable = customItem.ClassDefinition.Properties(false);
					foreach (IECProperty property in enumerable)
					{
						IECPropertyValue propertyValue = customItem.GetPropertyValue("BoreholeID");
						cones.Add(entry);
						break;
					}
				}
			}
			return visibleBoreholes;
		}

		public static void Test()
		{
			Dictionary<IDgnECInstance, Range3d> visibleBoreholes = new Dictionary<IDgnECInstance, Range3d>();
			Utilities.ComApp.CadInputQueue.SendCommand("fit view extended 1", false);
			Utilities.ComApp.CadInputQueue.SendCommand("place fence view 1", false);
			Fence fence = Utilities.ComApp.ActiveDesignFile.Fence;
			if (fence.IsDefined)
			{
				List<Bentley.Interop.MicroStationDGN.Element> cones = new List<Bentley.Interop.MicroStationDGN.Element>();
				ElementEnumerator contents = fence.GetContents(true, true);
				while (contents.MoveNext())
				{
					Bentley.Interop.MicroStationDGN.Element current = (Bentley.Interop.MicroStationDGN.Element)contents.Current;
					if (current.Type == MsdElementType.Cone)
					{
						cones.Add(current);
					}
				}
			}
		}

		private static Dictionary<IDgnECInstance, Range3d> ComBoreholesVisibleInModelxx(List<IDgnECInstance> lithograpyElements)
		{
			Dictionary<IDgnECInstance, Range3d> visibleBoreholes = new Dictionary<IDgnECInstance, Range3d>();
			Utilities.ComApp.CadInputQueue.SendCommand("fit view extended 1", false);
			Utilities.ComApp.CadInputQueue.SendCommand("place fence view 1", false);
			Fence fence = Utilities.ComApp.ActiveDesignFile.Fence;
			if (fence.IsDefined)
			{
				List<Bentley.Interop.MicroStationDGN.Element> fenceElements = new List<Bentley.Interop.MicroStationDGN.Element>();
				ElementEnumerator contents = fence.GetContents(true, true);
				while (contents.MoveNext())
				{
					fenceElements.Add((Bentley.Interop.MicroStationDGN.Element)contents.Current);
				}
				MessageBox.Show("Elements found: " + fenceElements.Count);
			}
			return visibleBoreholes;
		}

		// Dictionary of the boreholes visible in the fenced view and their range.
		private static Dictionary<IDgnECInstance, Range3d> ComBoreholesVisibleInModel(List<IDgnECInstance> lithograpyElements)
		{
			Dictionary<IDgnECInstance, Range3d> visibleBoreholes = new Dictionary<IDgnECInstance, Range3d>();
			// Fitting view 1 and placing a fence over it makes the fence hold what view 1 shows in
			// the just-activated model; the result depends on view 1 being open for that model.
			Utilities.ComApp.CadInputQueue.SendCommand("fit view extended 1", false);
			Utilities.ComApp.CadInputQueue.SendCommand("place fence view 1", false);
			int matchCount = 1;
			Fence fence = Utilities.ComApp.ActiveDesignFile.Fence;
			if (fence.IsDefined)
			{
				List<Bentley.Interop.MicroStationDGN.Element> fenceElements = new List<Bentley.Interop.MicroStationDGN.Element>();
				ElementEnumerator contents = fence.GetContents(true, true);
				while (contents.MoveNext())
				{
					fenceElements.Add((Bentley.Interop.MicroStationDGN.Element)contents.Current);
				}
				double uorPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
				foreach (IDgnECInstance lithograpyElement in lithograpyElements)
				{
					foreach (Bentley.Interop.MicroStationDGN.Element fenceElement in fenceElements)
					{
						// A fence element matches when its ID equals the borehole element's ID,
						// the borehole is a cone, and the fence element is on a level that is not
						// "default".
						if (fenceElement.ID64 != (long)lithograpyElement.Element.ElementId || lithograpyElement.Element.ElementType != MSElementType.Cone || fenceElement.Level == null || !(fenceElement.Level.Name.ToLower() != "default"))
						{
							continue;
						}
						try
						{
							DgnModelRef dgnModelRef = lithograpyElement.Element.DgnModelRef;
							// Only boreholes whose model reference is exactly a DgnAttachment,
							// that is, seen through a reference attachment, can be added; others
							// are skipped.
							if (lithograpyElement.Element.DgnModelRef.GetType() != typeof(DgnAttachment))
							{
								continue;
							}
							DgnAttachment dgnAttachment = (DgnAttachment)(object)lithograpyElement.Element.DgnModelRef;
							Bentley.DgnPlatformNET.Elements.ConeElement coneElement = (Bentley.DgnPlatformNET.Elements.ConeElement)(object)((DgnModelRef)dgnAttachment).GetDgnModel().FindElementById(lithograpyElement.Element.ElementId);
							DTransform3d transform = default(DTransform3d);
							dgnAttachment.GetTransformToParent(out transform, false);
							TransformInfo transformInfo = new TransformInfo(transform);
							coneElement.ApplyTransform(transformInfo);
							DRange3d range = default(DRange3d);
							coneElement.CalcElementRange(out range);
							DPoint3d bottomCenter = coneElement.BottomCenter;
							Range3d value = default(Range3d);
							value.High.X = range.High.X / uorPerMaster;
							value.High.Y = range.High.Y / uorPerMaster;
							value.High.Z = range.High.Z / uorPerMaster;
							value.Low.X = range.Low.X / uorPerMaster;
							value.Low.Y = range.Low.Y / uorPerMaster;
							value.Low.Z = range.Low.Z / uorPerMaster;
							double thirdWidth = (value.High.X - value.Low.X) / 3.0;
							value.Low.X += thirdWidth;
							List<string> propertyTexts = new List<string>();
							DgnECInstanceCollection elementProperties = DgnECManager.Manager.GetElementProperties(coneElement, ECQueryProcessFlags.SearchAllClasses);
							foreach (IDgnECInstance instance in elementProperties)
							{
								foreach (IECPropertyValue propertyValue in instance)
								{
									try
									{
										if (propertyValue.AccessString != null)
										{
											if (propertyValue.XmlStringValue != null)
											{
												propertyTexts.Add(propertyValue.AccessString + "|" + propertyValue.XmlStringValue + "|" + propertyValue.Type);
											}
											else
											{
												propertyTexts.Add(propertyValue.AccessString + "|null|" + propertyValue.Type);
											}
										}
									}
									catch (Exception)
									{
									}
								}
							}
							matchCount++;
							visibleBoreholes.Add(lithograpyElement, fenceElement.Range);
						}
						catch (Exception ex2)
						{
							MessageBox.Show("Exception encountered: " + ex2.Message);
						}
					}
				}
			}
			return visibleBoreholes;
		}

		private static Dictionary<IDgnECInstance, Range3d> ComBoreholesVisibleInModel2(List<IDgnECInstance> lithograpyElements)
		{
			Dictionary<IDgnECInstance, Range3d> visibleBoreholes = new Dictionary<IDgnECInstance, Range3d>();
			Utilities.ComApp.CadInputQueue.SendCommand("fit view extended 1", false);
			Utilities.ComApp.CadInputQueue.SendCommand("place fence view 1", false);
			Fence fence = Utilities.ComApp.ActiveDesignFile.Fence;
			if (fence.IsDefined)
			{
				ElementEnumerator contents = fence.GetContents(true, true);
				List<Bentley.Interop.MicroStationDGN.Element> cones = new List<Bentley.Interop.MicroStationDGN.Element>();
				while (contents.MoveNext())
				{
					Bentley.Interop.MicroStationDGN.Element current = (Bentley.Interop.MicroStationDGN.Element)contents.Current;
					foreach (IDgnECInstance lithograpyElement in lithograpyElements)
					{
						if (current.ID64 == (long)lithograpyElement.Element.ElementId && lithograpyElement.Element.ElementType == MSElementType.Cone)
						{
							cones.Add((Bentley.Interop.MicroStationDGN.Element)contents.Current);
						}
					}
				}
				List<Bentley.Interop.MicroStationDGN.Element> displayedElements = new List<Bentley.Interop.MicroStationDGN.Element>();
				Bentley.Interop.MicroStationDGN.View view = Utilities.ComApp.ActiveModelReference.DesignFile.Views[1];
				while (contents.MoveNext())
				{
					Bentley.Interop.MicroStationDGN.Element displayedElement = (Bentley.Interop.MicroStationDGN.Element)contents.Current;
					if (displayedElement.Level != null && displayedElement.Level.get_IsEffectivelyDisplayedInView(view))
					{
						displayedElements.Add((Bentley.Interop.MicroStationDGN.Element)contents.Current);
					}
				}
				double uorPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
				foreach (IDgnECInstance boreholeElement in lithograpyElements)
				{
					foreach (Bentley.Interop.MicroStationDGN.Element fenceElement in displayedElements)
					{
						if (fenceElement.ID64 != (long)boreholeElement.Element.ElementId)
						{
							continue;
						}
						try
						{
							DgnModelRef dgnModelRef = boreholeElement.Element.DgnModelRef;
							if (boreholeElement.Element.DgnModelRef.GetType() != typeof(DgnAttachment))
							{
								continue;
							}
							DgnAttachment dgnAttachment = (DgnAttachment)(object)boreholeElement.Element.DgnModelRef;
							Bentley.DgnPlatformNET.Elements.ConeElement coneElement = (Bentley.DgnPlatformNET.Elements.ConeElement)(object)((DgnModelRef)dgnAttachment).GetDgnModel().FindElementById(boreholeElement.Element.ElementId);
							DTransform3d transform = default(DTransform3d);
							dgnAttachment.GetTransformToParent(out transform, false);
							TransformInfo transformInfo = new TransformInfo(transform);
							coneElement.ApplyTransform(transformInfo);
							DRange3d range = default(DRange3d);
							coneElement.CalcElementRange(out range);
							DPoint3d bottomCenter = coneElement.BottomCenter;
							Range3d value = default(Range3d);
							value.High.X = range.High.X / uorPerMaster;
							value.High.Y = range.High.Y / uorPerMaster;
							value.High.Z = range.High.Z / uorPerMaster;
							value.Low.X = range.Low.X / uorPerMaster;
							value.Low.Y = range.Low.Y / uorPerMaster;
							value.Low.Z = range.Low.Z / uorPerMaster;
							double thirdWidth = (value.High.X - value.Low.X) / 3.0;
							value.Low.X += thirdWidth;
							List<string> propertyTexts = new List<string>();
							DgnECInstanceCollection elementProperties = DgnECManager.Manager.GetElementProperties(coneElement, ECQueryProcessFlags.SearchAllClasses);
							foreach (IDgnECInstance instance in elementProperties)
							{
								foreach (IECPropertyValue propertyValue in instance)
								{
									try
									{
										if (propertyValue.AccessString != null)
										{
											if (propertyValue.XmlStringValue != null)
											{
												propertyTexts.Add(propertyValue.AccessString + "|" + propertyValue.XmlStringValue + "|" + propertyValue.Type);
											}
											else
											{
												propertyTexts.Add(propertyValue.AccessString + "|null|" + propertyValue.Type);
											}
										}
									}
									catch
									{
									}
								}
							}
							if (!lithograpyElements.Contains(boreholeElement))
							{
								visibleBoreholes.Add(boreholeElement, fenceElement.Range);
							}
						}
						catch (Exception ex2)
						{
							MessageBox.Show("Exception encountered: " + ex2.Message);
						}
					}
				}
			}
			return visibleBoreholes;
		}

		// Check if element is referenced
		private static bool IsAttachmentElement(Bentley.DgnPlatformNET.Elements.Element element, DgnModelRef dgnModelRef)
		{
			DgnModelRef elementModelRef = element.DgnModelRef;
			foreach (DgnAttachment dgnAttachment in dgnModelRef.GetDgnAttachments())
			{
				if (((DgnModelRef)dgnAttachment).GetDgnFile().GetFileName() == elementModelRef.GetDgnFile().GetFileName() && ((DgnModelRef)dgnAttachment).GetDgnModel().ModelName == elementModelRef.GetDgnModel().ModelName)
				{
					return true;
				}
			}
			return false;
		}

		// Get all borehole elements in all schemas
		public static List<IDgnECInstance> GetLithograpyElements()
		{
			// Searches every custom schema of the model for a class named lithography, in any
			// case.
			List<string> customSchemasNamesForModel = ItemTypes.GetCustomSchemasNamesForModel();
			List<IDgnECInstance> elements = new List<IDgnECInstance>();
			foreach (string schemaName in customSchemasNamesForModel)
			{
				IECSchema itemTypeSchema = ItemTypes.GetItemTypeSchema(schemaName);
				foreach (IECClass @class in itemTypeSchema.GetClasses())
				{
					if (!(@class.Name.ToLower() == "lithography"))
					{
						continue;
					}
					// All item-type instances of the matching schema are fetched, then filtered
					// down to those whose class is lithography, so instances of other classes in
					// that schema are dropped.
					List<IDgnECInstance> itemTypeInstances = ItemTypes.GetItemTypeInstances(schemaName, true);
					if (itemTypeInstances.Count <= 0)
					{
						continue;
					}
					foreach (IDgnECInstance instance in itemTypeInstances)
					{
						if (instance.ClassDefinition.Name.ToLower() == "lithography")
						{
							elements.Add(instance);
						}
					}
				}
			}
			return elements;
		}

		// Get all water table elements in all schemas
		public static List<IDgnECInstance> GetWaterTableElements()
		{
			// Same search as GetLithograpyElements, but for classes named watertable.
			List<string> customSchemasNamesForModel = ItemTypes.GetCustomSchemasNamesForModel();
			List<IDgnECInstance> elements = new List<IDgnECInstance>();
			foreach (string schemaName in customSchemasNamesForModel)
			{
				IECSchema itemTypeSchema = ItemTypes.GetItemTypeSchema(schemaName);
				foreach (IECClass @class in itemTypeSchema.GetClasses())
				{
					if (!(@class.Name.ToLower() == "watertable"))
					{
						continue;
					}
					List<IDgnECInstance> itemTypeInstances = ItemTypes.GetItemTypeInstances(schemaName, true);
					if (itemTypeInstances.Count <= 0)
					{
						continue;
					}
					foreach (IDgnECInstance instance in itemTypeInstances)
					{
						// Only instances of the watertable class are kept from the schema's full
						// instance list.
						if (instance.ClassDefinition.Name.ToLower() == "watertable")
						{
							elements.Add(instance);
						}
					}
				}
			}
			return elements;
		}
	}
}
