/*
 * Dialog hands off to the program's drainage point placement, while Report gathers every item type
 * instance whose class is named drainageoutfall, in any letter case, across the model's custom
 * schemas. It reads each instance's properties into a DrainageOutfallObject through a COM property
 * handler and passes the list to CreateDrainageOutfallReport. That method asks for a save path,
 * writes a header row plus one row per outfall with ClosedXML, saves the workbook and tries to
 * open it. Errors in either step end in a message box instead of propagating.
 */
using ClosedXML.Excel;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using PELTELIN.CADD.Bentley.Connect;
using System.Diagnostics;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace BrareLor {
    class KeyinCommands {
        /// <summary>
        /// Ignores its argument and only forwards to placeDrainagePoint on the object returned by
        /// Program.Instance().
        /// </summary>
        public static void Dialog(string unparsed) {
            Program.Instance().placeDrainagePoint();
        }

        public static void Report(string unparsed) {
            try {
                // Each schema is scanned for a class named drainageoutfall; a schema without one
                // contributes nothing.
                List<string> schemaNames = ItemTypes.GetCustomSchemasNamesForModel();
                List<IDgnECInstance> itemTypeInstances = new List<IDgnECInstance>();
                string drainageoutfall = "drainageoutfall";
                foreach (string schemaName in schemaNames) {
                    foreach (IECClass itemTypeClass in ItemTypes.GetItemTypeSchema(schemaName).GetClasses()) {
                        // Names are compared lower-cased, so DrainageOutfall or DRAINAGEOUTFALL
                        // also match.
                        if (itemTypeClass.Name.ToLower() == drainageoutfall) {
                            // This returns instances from the whole schema, so the inner check
                            // keeps only those of the outfall class.
                            List<IDgnECInstance> instances = ItemTypes.GetItemTypeInstances(schemaName, true);
                            if (instances.Count > 0) {
                                foreach (IDgnECInstance inst in instances) {
                                    if (inst.ClassDefinition.Name.ToLower() == drainageoutfall) {
                                        itemTypeInstances.Add(inst);
                                    }
                                }
                            }
                        }
                    }
                }
                // Iterate and add outfall objects to list
                List<DrainageOutfallObject> outfallObjects = new List<DrainageOutfallObject>();
                // Each instance is looked up again through the COM interop layer by its element
                // id, because the property handler reads item type values by access string from
                // that element.
                foreach (IDgnECInstance inst in itemTypeInstances) {
                    DrainageOutfallObject outfallObject = new DrainageOutfallObject();
                    Bentley.Interop.MicroStationDGN.ModelReference meta = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;
                    long id = (long)inst.Element.ElementId;
                    Bentley.Interop.MicroStationDGN.Element lineElm = (Bentley.Interop.MicroStationDGN.Element)meta.GetElementByID(ref id);
                    Bentley.Interop.MicroStationDGN.PropertyHandler pHandler = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreatePropertyHandler(lineElm);
                    outfallObject.ElementId = (long)inst.Element.ElementId;
                    // A property is read only if its access string can be selected; otherwise the
                    // field stays null. The (string) cast throws for a non-string value, which
                    // stops the whole report in the outer catch.
                    if (pHandler.SelectByAccessString("Outfall_Info")) {
                        outfallObject.OutfallInfo = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Description")) {
                        outfallObject.Description = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Latitude")) {
                        outfallObject.Latitude = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Longitude")) {
                        outfallObject.Longitude = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Alignment")) {
                        outfallObject.AssociatedAlignment = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Station")) {
                        outfallObject.Station = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Offset")) {
                        outfallObject.Offset = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Drainage_Area")) {
                        outfallObject.DrainageArea = (string)pHandler.GetValue();
                    }
                    if (pHandler.SelectByAccessString("Receiving_Water")) {
                        outfallObject.ReceivingWater = (string)pHandler.GetValue();
                    }
                    string line = string.Format(
                                    "{0}\t{1}\t{2}{3}\t{4}{5}\t{6}\t{7}",
                                    outfallObject.OutfallInfo, outfallObject.Description,
                                    outfallObject.Latitude, outfallObject.Longitude,
                                    outfallObject.Station, outfallObject.Offset,
                                    outfallObject.DrainageArea, outfallObject.ReceivingWater);
                    outfallObjects.Add(outfallObject);
                }
                // Called even when no instances were found, so the save dialog still appears and a
                // report holding only headers can be written.
                CreateDrainageOutfallReport(outfallObjects);
            }
            catch (System.Exception ex) {
                MessageBox.Show(ex.Message);
            }
        }

        private static void CreateDrainageOutfallReport(List<DrainageOutfallObject> outfallObjects) {
            try {
                // Get the variable
                string worksetRootPath = string.Empty;
                // Without the workset root variable the path stays empty and the dialog starts
                // from a relative permits folder.
                if (ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT")) {
                    // Get the value
                    worksetRootPath = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
                }
                // Joined with no separator, so the variable's value must end in a path separator
                // to point inside the workset root.
                string permitsPath = worksetRootPath + @"permits";
                SaveFileDialog sfd = new SaveFileDialog();
                sfd.Filter = "xlsx files (*.xlsx)|*.xlsx|All files (*.*)|*.*";
                sfd.InitialDirectory = permitsPath;
                sfd.FileName = "CGPOutfallReport.xlsx";
                // Nothing is written if the dialog is cancelled.
                if (sfd.ShowDialog() == DialogResult.OK) {
                    // Data starts at row 2 because row 1 holds the headers; the third outfall, for
                    // example, lands in row 4.
                    int row = 2;
                    XLWorkbook wb = new XLWorkbook();
                    var ws = wb.Worksheets.Add("Drainage Outfall");
                    /* Set worksheet style and headers */
                    ws.Style.Font.FontName = "PELTELIN";
                    ws.Style.Font.FontSize = 9;
                    // Set on the whole worksheet, so headers and data alike are centred in 9-point
                    // type.
                    ws.Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                    ws.Cell("A1").Value = "Outfall Info:";
                    ws.Cell("B1").Value = "Description:";
                    ws.Cell("C1").Value = "Location (Lat/Long):";
                    ws.Cell("D1").Value = "Location (Alignment/Sta/Offset):";
                    ws.Cell("E1").Value = "Drainage Area:";
                    ws.Cell("F1").Value = "Receiving Water:";
                    /* Headers Style */
                    ws.Range("A1:F1").Style.Font.Bold = true;
                    ws.Range("A1:F1").Style.Border.SetBottomBorder(XLBorderStyleValues.Medium);
                    ws.Column("A").Width = 17;
                    ws.Column("B").Width = 20;
                    ws.Column("C").Width = 44;
                    ws.Column("D").Width = 40;
                    ws.Column("E").Width = 20;
                    ws.Column("F").Width = 20;
                    foreach (DrainageOutfallObject outfall in outfallObjects) {
                        ws.Cell("A" + row.ToString()).Value = outfall.OutfallInfo;
                        ws.Cell("B" + row.ToString()).Value = outfall.Description;
                        // Null latitude or longitude format as empty text, giving ", " when
                        // neither was read; column D likewise joins alignment, station and offset
                        // with " / ".
                        ws.Cell("C" + row.ToString()).Value = string.Format("{0}, {1}", outfall.Latitude, outfall.Longitude);
                        ws.Cell("D" + row.ToString()).Value = string.Format("{0} / {1} / {2}", outfall.AssociatedAlignment, outfall.Station, outfall.Offset);
                        ws.Cell("E" + row.ToString()).Value = outfall.DrainageArea;
                        ws.Cell("F" + row.ToString()).Value = outfall.ReceivingWater;
                        row++;
                    }
                    try {
                        // Any save failure is replaced by a plain "Error saving file" message,
                        // which the outer catch shows.
                        wb.SaveAs(sfd.FileName);
                    }
                    catch (System.Exception) {
                        throw new System.Exception("Error saving file");
                    }
                    try {
                        // Starting a process on the file path opens it with the program associated
                        // with .xlsx; failures here are ignored because the report is already
                        // saved.
                        if (System.IO.File.Exists(sfd.FileName)) {
                            Process process = new Process();
                            process.StartInfo.FileName = sfd.FileName;
                            process.Start();
                        }
                    }
                    catch (System.Exception) { }
                }
            }
            catch (System.Exception ex) {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Builds a line element whose end points both sit at the origin, a zero-length segment in
        /// the given model, and returns it.
        /// </summary>
        private static LineElement CreateLineElement(DgnModel dgnModel) {
            DPoint3d dPoint3Da = new DPoint3d(0, 0, 0);
            DPoint3d dPoint3Db = new DPoint3d(0, 0, 0);
            DSegment3d dSegment3d = new DSegment3d(dPoint3Da, dPoint3Db);
            LineElement lineElement = new LineElement(dgnModel, null, dSegment3d);
            return lineElement;
        }
    }
}
