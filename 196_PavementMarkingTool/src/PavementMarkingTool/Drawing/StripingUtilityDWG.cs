/*
 * Holds the per-stripe pattern settings and the helper routines a pavement-marking tool uses in
 * AutoCAD and Civil 3D: letting the user pick curves, alignments and points, building a polyline
 * run along a picked path, and tagging stripe entities with XData and an Xrecord. Six stripe slots
 * (0 to 5) keep their dash, skip, has-skip and solid values in shared static properties.
 * InitStripeCorrectionProperties zeroes all of them, SetDashAndSkipLengths2/3, SetSolidFlags and
 * SetSkipFlags fill one slot, and CreatePline reads the slot named by its stripeIndex when it
 * pulls a stripe's end back to a pattern boundary. CreatePline explodes the source curve, chains
 * the pieces into one Polyline, orders the two picked points along it and clips out the run
 * between them. SetStripeXData and AddStripeXrecord write values in the order PropertyNames lists,
 * and ReadStripeXData reads the Xrecord back through GetXrecordValues and labels each value by its
 * position in that list.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Common;
using System;
using System.Collections.Generic;
using System.Linq;
using Alignment = Autodesk.Civil.DatabaseServices.Alignment;

namespace PavementMarkingTool.Drawing
{
    /// <summary>
    /// Utility methods for drawing stripes in AutoCAD.
    /// </summary>
    public static class StripingUtilityDWG
    {
        #region Striping Properties

        /// <summary>
        /// The members are in the same order as the names in PropertyNames, so casting a member to
        /// int gives the index of its name in that list, for example (int)Properites.Layer is 2 and
        /// PropertyNames[2] is "Layer".
        /// </summary>
        public enum Properites
        {
            PayItem,
            Description,
            Layer,
            Block,
            ComputeMethod,
            ComputeMethodType,
            QuantityFactor,
            BlockScale,
            BlockLibrary,
            CategoryPath,
            AlignmentName,
            adhoc
        }

        /// <summary>
        /// The order of these twelve names is the order in which SetStripeXData writes its
        /// name=value strings and AddStripeXrecord writes its Text values. ReadStripeXData labels
        /// each stored value by its index here, so any value past the twelfth gets an empty label.
        /// </summary>
        public static List<string> PropertyNames = new List<string>() { "PayItem", "Description", "Layer", "Block", "ComputeMethod", "ComputeMethodType", "QuantityFactor", "BlockScale", "BlockLibrary", "CategoryPath", "AlignmentName", "adhoc" };

        /// <summary>
        /// Stripe00: dash1
        /// </summary>
        public static int Stripe00Dash1 { get; set; }

        /// <summary>
        /// Stripe00: dash2
        /// </summary>
        public static int Stripe00Dash2 { get; set; }

        /// <summary>
        /// Stripe00: skip
        /// default: no skips
        /// </summary>
        public static int Stripe00Skip { get; set; }

        /// <summary>
        /// Stripe00: has a skip?
        /// default: No, it doesn't have any skips.
        /// </summary>
        public static bool Stripe00HasSkip { get; set; }

        /// <summary>
        /// Stripe00: is solid?
        /// default: No, it isn't solid
        /// </summary>
        public static bool Stripe00Solid { get; set; }

        /// <summary>
        /// Stripe01: dash1
        /// </summary>
        public static int Stripe01Dash1 { get; set; }

        /// <summary>
        /// Stripe01: dash2
        /// </summary>
        public static int Stripe01Dash2 { get; set; }

        /// <summary>
        /// Stripe01: skip
        /// default: no skips
        /// </summary>
        public static int Stripe01Skip { get; set; }

        /// <summary>
        /// Stripe01: has a skip?
        /// default: No, it doesn't have any skips.
        /// </summary>
        public static bool Stripe01HasSkip { get; set; }

        /// <summary>
        /// Stripe01: is solid?
        /// default: No, it isn't solid
        /// </summary>
        public static bool Stripe01Solid { get; set; }

        /// <summary>
        /// Stripe02: dash1
        /// </summary>
        public static int Stripe02Dash1 { get; set; }

        /// <summary>
        /// Stripe02: dash2
        /// </summary>
        public static int Stripe02Dash2 { get; set; }

        /// <summary>
        /// Stripe02: skip
        /// default: no skips
        /// </summary>
        public static int Stripe02Skip { get; set; }

        /// <summary>
        /// Stripe02: has a skip?
        /// default: No, it doesn't have any skips.
        /// </summary>
        public static bool Stripe02HasSkip { get; set; }

        /// <summary>
        /// Stripe02: is solid?
        /// default: No, it isn't solid
        /// </summary>
        public static bool Stripe02Solid { get; set; }

        /// <summary>
        /// Stripe03: dash1
        /// </summary>
        public static int Stripe03Dash1 { get; set; }

        /// <summary>
        /// Stripe03: dash2
        /// </summary>
        public static int Stripe03Dash2 { get; set; }

        /// <summary>
        /// Stripe03: skip
        /// default: no skips
        /// </summary>
        public static int Stripe03Skip { get; set; }

        /// <summary>
        /// Stripe03: has a skip?
        /// default: No, it doesn't have any skips.
        /// </summary>
        public static bool Stripe03HasSkip { get; set; }

        /// <summary>
        /// Stripe03: is solid?
        /// default: No, it isn't solid
        /// </summary>
        public static bool Stripe03Solid { get; set; }
        /// <summary>
        /// Stripe04: dash1
        /// </summary>
        public static int Stripe04Dash1 { get; set; }

        /// <summary>
        /// Stripe04: dash2
        /// </summary>
        public static int Stripe04Dash2 { get; set; }

        /// <summary>
        /// Stripe04: skip
        /// default: no skips
        /// </summary>
        public static int Stripe04Skip { get; set; }

        /// <summary>
        /// Stripe04: has a skip?
        /// default: No, it doesn't have any skips.
        /// </summary>
        public static bool Stripe04HasSkip { get; set; }

        /// <summary>
        /// Stripe04: is solid?
        /// default: No, it isn't solid
        /// </summary>
        public static bool Stripe04Solid { get; set; }

        /// <summary>
        /// Stripe05: dash1
        /// </summary>
        public static int Stripe05Dash1 { get; set; }

        /// <summary>
        /// Stripe05: dash2
        /// </summary>
        public static int Stripe05Dash2 { get; set; }

        /// <summary>
        /// Stripe05: skip
        /// default: no skips
        /// </summary>
        public static int Stripe05Skip { get; set; }

        /// <summary>
        /// Stripe05: has a skip?
        /// default: No, it doesn't have any skips.
        /// </summary>
        public static bool Stripe05HasSkip { get; set; }

        /// <summary>
        /// Stripe05: is solid?
        /// default: No, it isn't solid
        /// </summary>
        public static bool Stripe05Solid { get; set; }

        #endregion //Striping Properties

        #region Striping Manipulation Logic

        /// <summary>
        /// This will set the values used for creating stripes.
        /// </summary>
        /// <param name="matchArray"></param>
        public static void SetDashAndSkipLengths3(string[] matchArray, int stripeIndex)
        {
            // matchArray must hold at least three entries, read as dash1, dash2 and skip. Any
            // entry that int.TryParse rejects, such as "1.5" or "", is stored as 0. A stripeIndex
            // outside 0 to 5 changes nothing. The HasSkip and Solid flags are left alone and are
            // set separately by SetSkipFlags and SetSolidFlags.
            int intOut = 0;
            switch (stripeIndex)
            {
                case 0:
                    Stripe00Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe00Dash2 = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    Stripe00Skip = int.TryParse(matchArray[2], out intOut) ? intOut : 0;
                    break;
                case 1:
                    Stripe01Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe01Dash2 = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    Stripe01Skip = int.TryParse(matchArray[2], out intOut) ? intOut : 0;
                    break;
                case 2:
                    Stripe02Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe02Dash2 = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    Stripe02Skip = int.TryParse(matchArray[2], out intOut) ? intOut : 0;
                    break;
                case 3:
                    Stripe03Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe03Dash2 = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    Stripe03Skip = int.TryParse(matchArray[2], out intOut) ? intOut : 0;
                    break;
                case 4:
                    Stripe04Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe04Dash2 = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    Stripe04Skip = int.TryParse(matchArray[2], out intOut) ? intOut : 0;
                    break;
                case 5:
                    Stripe05Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe05Dash2 = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    Stripe05Skip = int.TryParse(matchArray[2], out intOut) ? intOut : 0;
                    break;
            }
        }

        /// <summary>
        /// This will set the values used for creating stripes.
        /// </summary>
        /// <param name="matchArray"></param>
        public static void SetDashAndSkipLengths2(string[] matchArray, int stripeIndex)
        {
            // This is the two-value form: matchArray[0] becomes dash1 and matchArray[1] becomes
            // skip, while dash2 keeps its current value. Calling InitStripeCorrectionProperties
            // first leaves dash2 at 0. For example, ["10", "30"] on slot 0 gives Dash1 10 and Skip
            // 30, so CalcFormula works with a 40-unit pattern period.
            int intOut = 0;
            switch (stripeIndex)
            {
                case 0:
                    Stripe00Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe00Skip = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    break;
                case 1:
                    Stripe01Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe01Skip = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    break;
                case 2:
                    Stripe02Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe02Skip = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    break;
                case 3:
                    Stripe03Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe03Skip = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    break;
                case 4:
                    Stripe04Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe04Skip = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    break;
                case 5:
                    Stripe05Dash1 = int.TryParse(matchArray[0], out intOut) ? intOut : 0;
                    Stripe05Skip = int.TryParse(matchArray[1], out intOut) ? intOut : 0;
                    break;
            }
        }

        /// <summary>
        /// What this does is reset the properties used to draw stripes.  This way
        /// the stripes code is using a fresh set of values each time it is used.
        /// </summary>
        public static void InitStripeCorrectionProperties()
        {
            //Stripe0 properites
            Stripe00Dash1 = 0;
            Stripe00Dash2 = 0;
            Stripe00Skip = 0;
            Stripe00HasSkip = false;
            Stripe00Solid = false;

            //Stripe1 properites
            Stripe01Dash1 = 0;
            Stripe01Dash2 = 0;
            Stripe01Skip = 0;
            Stripe01HasSkip = false;
            Stripe01Solid = false;

            //Stripe2 properites
            Stripe02Dash1 = 0;
            Stripe02Dash2 = 0;
            Stripe02Skip = 0;
            Stripe02HasSkip = false;
            Stripe02Solid = false;

            //Stripe3 properites
            Stripe03Dash1 = 0;
            Stripe03Dash2 = 0;
            Stripe03Skip = 0;
            Stripe03HasSkip = false;
            Stripe03Solid = false;

            //Stripe4 properites
            Stripe04Dash1 = 0;
            Stripe04Dash2 = 0;
            Stripe04Skip = 0;
            Stripe04HasSkip = false;
            Stripe04Solid = false;

            //Stripe5 properites
            Stripe05Dash1 = 0;
            Stripe05Dash2 = 0;
            Stripe05Skip = 0;
            Stripe05HasSkip = false;
            Stripe05Solid = false;
        }

        /// <summary>
        /// This only ever sets a flag to true, and only InitStripeCorrectionProperties clears it
        /// again. A solid slot makes CalcFormula return the picked end point unchanged, so the
        /// stripe is not pulled back to a pattern boundary.
        /// </summary>
        public static void SetSolidFlags(int stripeIndex)
        {
            switch (stripeIndex)
            {
                case 0:
                    Stripe00Solid = true;
                    break;
                case 1:
                    Stripe01Solid = true;
                    break;
                case 2:
                    Stripe02Solid = true;
                    break;
                case 3:
                    Stripe03Solid = true;
                    break;
                case 4:
                    Stripe04Solid = true;
                    break;
                case 5:
                    Stripe05Solid = true;
                    break;
            }
        }

        /// <summary>
        /// This turns on the dash-or-skip snapping step in CalcFormula for the slot. The skip
        /// length itself comes from SetDashAndSkipLengths2/3. Like the solid flag, it stays set
        /// until InitStripeCorrectionProperties runs.
        /// </summary>
        public static void SetSkipFlags(int stripeIndex)
        {
            switch (stripeIndex)
            {
                case 0:
                    Stripe00HasSkip = true;
                    break;
                case 1:
                    Stripe01HasSkip = true;
                    break;
                case 2:
                    Stripe02HasSkip = true;
                    break;
                case 3:
                    Stripe03HasSkip = true;
                    break;
                case 4:
                    Stripe04HasSkip = true;
                    break;
                case 5:
                    Stripe05HasSkip = true;
                    break;
            }
        }

        #endregion //Striping Manipulation Logic

        #region Draw Stripes

        /// <summary>
        /// Collects the layers of the current stripes for a path (line, arc, circle)
        /// and prepares the stripe curve lists.
        /// </summary>
        /// <param name="routeLine"></param>
        /// <param name="offsetPoint"></param>
        /// <param name="graphicGroup"></param>
        public static void DrawLineElementStripes(Entity routeLine, Point3d offsetPoint, int graphicGroup, bool freeForm = false)
        {
            // A null route entity ends the method before any stripe slot is read.
            if (routeLine == null)
                return;

            // Each layer name is empty when its Program stripe slot is null; otherwise it is the
            // Layer attribute of that slot's pay item.
            string layer0 = Program.Stripe00 == null ? string.Empty : Program.Stripe00.PavementPayItem.attributes.Layer;
            string layer1 = Program.Stripe01 == null ? string.Empty : Program.Stripe01.PavementPayItem.attributes.Layer;
            string layer2 = Program.Stripe02 == null ? string.Empty : Program.Stripe02.PavementPayItem.attributes.Layer;
            string layer3 = Program.Stripe03 == null ? string.Empty : Program.Stripe03.PavementPayItem.attributes.Layer;
            string layer4 = Program.Stripe04 == null ? string.Empty : Program.Stripe04.PavementPayItem.attributes.Layer;
            string layer5 = Program.Stripe05 == null ? string.Empty : Program.Stripe05.PavementPayItem.attributes.Layer;

            List<Entity> curveCollBase0 = new List<Entity>();
            List<Entity> curveCollBase1 = new List<Entity>();
            List<Entity> curveCollBase2 = new List<Entity>();
            List<Entity> curveCollBase3 = new List<Entity>();
            List<Entity> curveCollBase4 = new List<Entity>();
            List<Entity> curveCollBase5 = new List<Entity>();
        }
        #endregion //DRAW STRIPES

        #region User Controls Support Methods

        /// <summary>
        /// The value returned is the distance along curveEntity measured to the point that the
        /// handler's GetOffset gives back. The CurveEntity property is assigned before GetOffset is
        /// called. lastpoint receives the handler's LastCursorPoint once GetOffset has returned.
        /// </summary>
        public static double GetOffsetDistanceFromPointToCurve(System.Windows.Controls.Button button, Curve curveEntity, out Point3d lastpoint)
        {
            PointMonitorEventHandlers pme = new PointMonitorEventHandlers();
            pme.CurveEntity = curveEntity;
            double offsetDistance = curveEntity.GetDistAtPoint(pme.GetOffset());
            lastpoint = pme.LastCursorPoint;
            return offsetDistance;
        }

        /// <summary>
        /// Each call creates a new PointMonitorEventHandlers and passes the curve straight to
        /// GetPointOnCurve, so no handler state carries over between calls.
        /// </summary>
        public static Point3d ReadPointFromCurve(Curve curveEntity)
        {
            PointMonitorEventHandlers pme = new PointMonitorEventHandlers();
            return pme.GetPointOnCurve(curveEntity);
        }

        /// <summary>
        /// Allow user to pick point on element.
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="message"></param>
        /// <returns></returns>
        public static Point3d GetPoint(Transaction tr, string message)
        {
            // The leading newline puts the prompt on a fresh command-line row instead of appending
            // it to earlier text.
            PromptPointOptions ppo = new PromptPointOptions("\n" + message);
            PromptPointResult ppr = Active.Editor.GetPoint(ppo);
            return ppr.Value;
        }

        /// <summary>
        /// This adds a simple record to the AutoCAD RegApp table.
        /// </summary>
        /// <param name="regAppNames"></param>
        public static void AddRegAppTableRecord(List<string> regAppNames)
        {
            try
            {
                // All new records are added in one open-close transaction and committed together.
                // If anything throws, the exception is logged and swallowed, and nothing from this
                // call is committed.
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    RegAppTable regAppTable = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);
                    foreach (string regAppName in regAppNames)
                    {
                        // Names already in the table are skipped. This lets SetStripeXData call
                        // the method for every stripe without creating duplicate records.
                        if (regAppTable.Has(regAppName))
                        {
                        }
                        else
                        {
                            // A new record must be added to the RegApp table and then registered
                            // with the transaction, or it is not written to the database.
                            RegAppTableRecord regAppTableRecord = new RegAppTableRecord();
                            regAppTableRecord.Name = regAppName;
                            regAppTable.Add(regAppTableRecord);
                            tr.AddNewlyCreatedDBObject(regAppTableRecord, true);
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception e)
            {
                Program.LogEx(e);
            }
        }

        /// <summary>
        /// This puts the striping layer onto the polyline.
        /// </summary>
        /// <param name="stripe"></param>
        /// <param name="polyline"></param>
        /// <param name="tr"></param>
        public static void AddLayerToStripe(PavementMarking stripe, ref Polyline polyline, Transaction tr)
        {
            // The layer is applied only when the pay item names one and that name exists in the
            // drawing's layer table, so a name the drawing lacks is never assigned. Otherwise the
            // polyline keeps the layer it already has.
            if (stripe.PavementPayItem.attributes.Layer != null)
            {
                LayerTable lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                if (lt.Has(stripe.PavementPayItem.attributes.Layer))
                    polyline.Layer = stripe.PavementPayItem.attributes.Layer;
            }
        }

        public static void AddSymbologyToPolyLine(ref Polyline polyline)
        {
            //This gets the stripe to look the way it looked in Microstation.
            polyline.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256);
            // With the ByLayer colour set just above, lineweight and linetype also follow the
            // layer, so the stripe's look comes from the layer that AddLayerToStripe assigned.
            polyline.LineWeight = LineWeight.ByLayer;
            polyline.Linetype = "ByLayer";
            // Plinegen makes the linetype pattern run continuously through the polyline's vertices
            // instead of restarting at each vertex.
            polyline.Plinegen = true;
        }

        /// <summary>
        /// Create the Xdata on the stripe.
        /// </summary>
        /// <param name="pm">The Pavement Marking that you want to set the XData with.</param>
        /// <param name="rb">The result buffer used to contain the Xdata</param>
        /// <param name="alignmentName">The name of the current alignment.</param>
        public static void SetStripeXData(PavementMarking pm, ref ResultBuffer rb, string alignmentName)
        {
            try
            {
                // The first twelve entries follow PropertyNames order as "name=value" strings.
                // Only PayItem, Description, Layer, BlockScale and AlignmentName carry values; the
                // rest end in "=". UnitOfMeasure is added after them as a thirteenth string.
                List<string> valueList = new List<string>();
                valueList.Add("PayItem=" + pm.PavementPayItem.attributes.Id);
                valueList.Add("Description=" + pm.PavementPayItem.attributes.Description);
                valueList.Add("Layer=" + pm.PavementPayItem.attributes.Layer);
                valueList.Add("Block=");
                valueList.Add("ComputeMethod=");
                valueList.Add("ComputeMethodType=");
                valueList.Add("QuantityFactor=");
                valueList.Add("BlockScale=1.0");
                valueList.Add("BlockLibrary=");
                valueList.Add("CategoryPath=");
                valueList.Add("AlignmentName=" + alignmentName);
                valueList.Add("adhoc="); //This is the Dirty Flag.

                // The unit of measure is looked up from the pay item id through PayItemDBUtility.
                valueList.Add("UnitOfMeasure=" + Common.PayItemDBUtility.GetUnitOfMeasureFromAECMerge(pm.PavementPayItem.attributes.Id));

                // An XData group can only be attached to an entity if its application name is
                // registered in the RegApp table. AddRegAppTableRecord commits those names in its
                // own transaction before the groups below are built.
                List<string> regAppNames = new List<string>();
                regAppNames.Add("ZalroRa");
                regAppNames.Add("AeccUiQTOEntityPayItemData");
                regAppNames.Add("AeccUiQTOPayItemFormulaParameters");
                StripingUtilityDWG.AddRegAppTableRecord(regAppNames);

                // Each group begins with its registered application name, followed by a 16-bit
                // integer code and then string values. Here the integer is 12 and the thirteen
                // strings of valueList follow. rb is only appended to; attaching it to an entity
                // is left to the caller.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "ZalroRa"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, 12));
                foreach (string str in valueList)
                    rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, str));

                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOPayItemFormulaParameters"));
                // The value here is a 16-bit integer to match the code. The same holds for the
                // group below.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)1));
                // The formula-parameter group carries only the pay item id, the same value as the
                // entity pay item group below.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pm.PavementPayItem.attributes.Id));

                // AeccUiQTOEntityPayItemData only contains the PayItemNumber.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOEntityPayItemData"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)2));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pm.PavementPayItem.attributes.Id)); //PavtPayItem
            }
            catch (System.Exception ex)
            {
                // A failure is logged and not rethrown, so rb keeps whatever groups were added
                // before the exception.
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// This prompts the user to select an alignment route.
        /// </summary>
        /// <param name="curve"></param>
        /// <param name="selAlignment"></param>
        /// <param name="entMessage"></param>
        public static void PromptUserForAlignment(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            try
            {
                Autodesk.AutoCAD.ApplicationServices.Document document = Active.Document;
                // Locking the document lets this code write to the drawing when it is called
                // outside a command, for example from a WPF control handler.
                using (Autodesk.AutoCAD.ApplicationServices.DocumentLock DocLocker = document.LockDocument())
                {
                    using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
                    {
                        var msg = "Select an alignment";
                        // GetEntity returns null when nothing was picked or the pick could not be
                        // processed. The method then returns without committing, which aborts the
                        // transaction.
                        var selectedEntity = PromptForEntityEndingEventHandler.GetEntity(document, tr, msg);
                        if (selectedEntity == null)
                        {
                            Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                            return;
                        }

                        entMessage = selectedEntity.Message;
                        // The hard cast throws for an object that is not a Curve, and the catch
                        // below reports that. The null test here only covers a null
                        // SelectedObject.
                        curve = (Curve)selectedEntity.SelectedObject;
                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            return;
                        }

                        Active.InfoMessage("Curve Type = " + curve.GetType().ToString());
                        // The type test works on the lower-cased full type name, so
                        // "Autodesk.Civil.DatabaseServices.Alignment" matches because it contains
                        // ".alignment".
                        if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                            selAlignment = (Alignment)curve;
                        else
                        {
                            // By the time this return runs, curve and entMessage have already been
                            // written back to the caller even though the pick is rejected, and the
                            // transaction is aborted without highlighting.
                            Active.InfoMessage("Selected entity was not an alignment.");
                            return;
                        }

                        // When the selection result's Remove flag is set, the curve's id is
                        // recorded in Program.ExternalCollection.
                        if (selectedEntity.Remove)
                            Program.ExternalCollection.Add(curve.Id);

                        Active.InfoMessage("Selected " + entMessage);
                        
                        // The curve is highlighted while its transaction is still open, before the
                        // commit.
                        curve.Highlight();

                        tr.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                // The user sees the exception text and it is also logged. Any ref values assigned
                // before the failure stay assigned.
                Active.InfoMessage("Could not select a reference entity.  - " + ex.Message);
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// This prompts the user to select a curve or alignment
        /// </summary>
        /// <param name="curve"></param>
        /// <param name="selAlignment"></param>
        /// <param name="entMessage"></param>
        public static void PromptUserForEntity(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            try
            {
                Autodesk.AutoCAD.ApplicationServices.Document document = Active.Document;
                using (Autodesk.AutoCAD.ApplicationServices.DocumentLock DocLocker = document.LockDocument())
                {
                    using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
                    {
                        var msg = "Select an object";
                        // Any curve is accepted here. selAlignment is written only when the pick
                        // is an alignment; otherwise it keeps whatever the caller passed in, so
                        // callers must clear it first if an earlier alignment should not carry
                        // over.
                        var selectedEntity = PromptForEntityEndingEventHandler.GetEntity(document, tr, msg);
                        if (selectedEntity == null)
                        {
                            Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                            tr.Dispose();
                            return;
                        }

                        entMessage = selectedEntity.Message;
                        curve = (Curve)selectedEntity.SelectedObject;
                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            tr.Dispose();
                            return;
                        }

                        Active.InfoMessage("Curve Type = " + curve.GetType().ToString());
                        if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                            selAlignment = (Alignment)curve;

                        if (selectedEntity.Remove)
                            Program.ExternalCollection.Add(curve.Id);
                        Active.InfoMessage("Selected " + entMessage);
                        curve.Highlight();

                        tr.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                Active.InfoMessage("Could not select a reference entity.  - " + ex.Message);
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// This sets an internal property used to store the element to stripe.
        /// </summary>
        /// <param name="message"></param>
        public static void UpdateFirstUserControlValues(string message)
        {
            // The setting to update is chosen by Program.guimode: stripes, separation or diverge.
            // Any other mode leaves every setting unchanged.
            if (Program.guimode == Program.GuiMode.stripes)
                PavementMarkingTool.Properties.Settings.Default.userStripeElementId = message;
            else if (Program.guimode == Program.GuiMode.separation)
                PavementMarkingTool.Properties.Settings.Default.userSeparationElement1Id = message;
            else if (Program.guimode == Program.GuiMode.diverge)
                PavementMarkingTool.Properties.Settings.Default.userDivergeElement1Id = message;
        }

        public static void UpdateSecondUserControlValues(string message)
        {
            // Stripes mode works from a single element, so there is no second element id to store.
            if (Program.guimode == Program.GuiMode.stripes)
                return;
            else if (Program.guimode == Program.GuiMode.separation)
                PavementMarkingTool.Properties.Settings.Default.userSeparationElement2Id = message;
            else if (Program.guimode == Program.GuiMode.diverge)
                PavementMarkingTool.Properties.Settings.Default.userDivergeElement2Id = message;
        }

        /// <summary>
        /// This sets the point fields to the START of the stripe line, and the END of the stripe.
        /// </summary>
        /// <param name="selAlignment"></param>
        /// <param name="curveEntity"></param>
        public static void FormatPointFieldContent(Alignment selAlignment, Curve curveEntity)
        {
            string startpointmessage = string.Empty;
            string endpointmessage = string.Empty;

            if (selAlignment != null)
            {
                // With the "00+00.00" format, a station of 1234.5 becomes "12+34.50" and 50
                // becomes "00+50.00". The two digits before the plus are always filled, and
                // anything higher spills left, so 123456 gives "1234+56.00".
                startpointmessage = string.Format("{0}", selAlignment.StartingStation.ToString("00+00.00")); 
                endpointmessage = string.Format("{0}", selAlignment.EndingStation.ToString("00+00.00"));
            }
            else
            {
                // With no alignment, curveEntity must be non-null. Each coordinate is shown with
                // up to two decimals and trailing zeros are dropped, so (3, 12.5, 0) reads "(3,
                // 12.5, 0)".
                startpointmessage = string.Format("({0}, {1}, {2})", curveEntity.StartPoint.X.ToString("0.##"), curveEntity.StartPoint.Y.ToString("0.##"), curveEntity.StartPoint.Z.ToString("0.##"));
                endpointmessage = string.Format("({0}, {1}, {2})", curveEntity.EndPoint.X.ToString("0.##"), curveEntity.EndPoint.Y.ToString("0.##"), curveEntity.EndPoint.Z.ToString("0.##"));
            }
            // Which settings receive the two strings depends on the current guimode.
            AddPointMessageToGUI(startpointmessage, endpointmessage);
        }
        /// <summary>
        /// This adds the point locations to the GUI.  We have three because we can
        /// stripe straight lines, horizontal stripes on curves, and do road breaks 
        /// </summary>
        /// <param name="startpointmessage"></param>
        /// <param name="endpointmessage"></param>
        private static void AddPointMessageToGUI(string startpointmessage, string endpointmessage)
        {
            // Each mode has its own pair of start and end settings. A mode not listed here
            // discards both strings.
            if (Program.guimode == Program.GuiMode.stripes)
            {
                PavementMarkingTool.Properties.Settings.Default.userStripeStartPoint = startpointmessage;
                PavementMarkingTool.Properties.Settings.Default.userStripeEndPoint = endpointmessage;
            }
            else if (Program.guimode == Program.GuiMode.separation)
            {
                PavementMarkingTool.Properties.Settings.Default.userSeparationStartPoint = startpointmessage;
                PavementMarkingTool.Properties.Settings.Default.userSeparationEndPoint = endpointmessage;
            }
            else if (Program.guimode == Program.GuiMode.diverge)
            {
                PavementMarkingTool.Properties.Settings.Default.userDivergeStartPoint = startpointmessage;
                PavementMarkingTool.Properties.Settings.Default.userDivergeEndPoint = endpointmessage;
            }
        }

        /// <summary>
        /// This sets the CIVIL 3D station or the coordinate value for the given
        /// point.  If an alignment is selected, then the alignment station is used,
        /// if not, then we fall back to coordinates.
        /// </summary>
        /// <param name="selectedPoint"></param>
        /// <param name="selAlignment"></param>
        /// <returns></returns>
        public static string FormatPointString(Point3d selectedPoint, Alignment selAlignment)
        {
            // The station is the distance along the alignment plus its starting station. For
            // example, a point 234.5 along an alignment that starts at station 1000 gives 1234.5,
            // shown as "12+34.50". GetDistAtPoint expects a point that lies on the alignment.
            if (selAlignment != null)
            return string.Format("{0}", (selAlignment.GetDistAtPoint(selectedPoint) + selAlignment.StartingStation).ToString("00+00.00"));
            else
            return string.Format("({0}, {1}, {2})", selectedPoint.X.ToString("0.##"), selectedPoint.Y.ToString("0.##"), selectedPoint.Z.ToString("0.##"));
        }

        public static Polyline CreatePline(Curve c, Point3d startingpoint, Point3d endingpint)
        {
             // This form uses stripe slot 0 with isStriping false, so the picked end point is
             // never pulled back to a pattern boundary.
             return CreatePline(c, startingpoint, endingpint, 0, false);
        }


        public static Polyline CreatePline(Curve c, Point3d startingpoint, Point3d endingpint, int stripeIndex, bool isStriping)
        {
            DBObjectCollection dboc = new DBObjectCollection();

            // Explode breaks a compound curve such as a polyline or an alignment into simpler
            // curves and leaves the source entity unchanged.
            try
            {
                //Explodes the curve entity passed in. It can produce collections of Lines, Arcs, Splines and Ellipses 
                //depending on what the object passed in is. Explodes the object based on its Explode implementation.
                c.Explode(dboc);
            }
            catch
            {
                // When Explode throws, the curve itself becomes the only piece, and the chaining
                // loop below has nothing further to join.
                dboc.Add(c);
            }

            // The first piece fixes the direction of the chain: its start point becomes vertex 0.
            // This step requires dboc to hold at least one piece.
            Curve currCurve = (Curve)dboc[0];

            // Every vertex is projected onto the world XY plane, so Z values are dropped from the
            // polyline.
            Plane plane = new Plane(new Point3d(0, 0, 0), Vector3d.ZAxis);
            Polyline p = new Polyline();
            // The bulge of the first segment is stored on its start vertex. It is computed with
            // the reversed flag off because this piece is traversed from start to end.
            p.AddVertexAt(p.NumberOfVertices, currCurve.StartPoint.Convert2d(plane), Pline.BulgeFromCurve(currCurve, false), 0, 0);
            p.AddVertexAt(p.NumberOfVertices, currCurve.EndPoint.Convert2d(plane), 0, 0, 0);
            dboc.Remove(currCurve);

            // Starting the counter one above the piece count makes the loop run at least once when
            // any pieces remain.
            int dbocCount = dboc.Count + 1;
            Point3d nextEnd = currCurve.EndPoint;
            // Each pass attaches at most one piece. The loop ends when every piece is used or when
            // a full pass attaches nothing. The chain only grows from its open end, so a piece
            // that touches only vertex 0 is never attached.
            while ((dboc.Count > 0) && (dboc.Count < dbocCount))
            {
                dbocCount = dboc.Count;
                foreach (Curve c1 in dboc)
                {
                    // A piece joins the chain if either of its ends equals the current open end,
                    // so pieces pointing the opposite way are accepted too.
                    if ((c1.StartPoint == nextEnd) || (c1.EndPoint == nextEnd))
                    {
                        // When the piece meets the chain at its end point it is traversed
                        // backwards, so its bulge is computed for the reversed direction. The
                        // bulge is then written to the current last vertex, where the new segment
                        // starts.
                        double bgval = Pline.BulgeFromCurve(c1, c1.EndPoint == nextEnd);
                        p.SetBulgeAt(p.NumberOfVertices - 1, bgval);
                        if (c1.StartPoint == nextEnd)
                            nextEnd = c1.EndPoint;
                        else
                            nextEnd = c1.StartPoint;
                        p.AddVertexAt(p.NumberOfVertices, nextEnd.Convert2d(plane), 0, 0, 0);
                        dboc.Remove(c1);
                        // The loop breaks right after Remove because the collection has changed,
                        // and the outer while starts a fresh pass.
                        break;
                    }
                }
            }

            Point3d ePoint, sPoint;
            // The two picked points are snapped onto the polyline and ordered by their distance
            // along it, so sPoint always comes first no matter which point the user picked first.
            if (p.GetDistAtPoint(p.GetClosestPointTo(startingpoint, false)) > p.GetDistAtPoint(p.GetClosestPointTo(endingpint, false)))
            {
                sPoint = p.GetClosestPointTo(endingpint, false);
                ePoint = p.GetClosestPointTo(startingpoint, false);
            }
            else
            {
                sPoint = p.GetClosestPointTo(startingpoint, false);
                ePoint = p.GetClosestPointTo(endingpint, false);
            }
            // Only stripe drawing with the non-perpendicular method moves the end point to a
            // pattern boundary; every other call keeps the snapped end.
            if (isStriping && !StripeUtility.StripingMethodDrawPerpendicular)
                ePoint = CalcFormula(p, sPoint, ePoint, stripeIndex);
            return GetPolylineFromCurveCount(p, sPoint, ePoint);
        }

        private static Point3d CalcFormula(Polyline p, Point3d sPoint, Point3d ePoint, int stripeIndex)
        {
            // p is replaced by the clipped run, so every distance from here on is measured from
            // sPoint, and the returned point lies on that run.
            p = GetPolylineFromCurveCount(p, sPoint, ePoint);
            var endDist = p.GetDistAtPoint(ePoint);
            double startDist = 0;
            switch (stripeIndex)
            {
                case 0:
                    // Calculate stripe boundaries.
                    int seg0Length = Stripe00Dash1 + Stripe00Dash2 + Stripe00Skip;
                    if (seg0Length == 0 || Stripe00Solid)
                        return ePoint;
                    // The start of the last whole pattern period is found by rounding the length
                    // down to a multiple of the period. For example, with Dash1 10, Dash2 0 and
                    // Skip 30 the period is 40, and an endDist of 95 gives startDist 80.
                    startDist = (Math.Floor(endDist / seg0Length)) * seg0Length;
                    // With a skip, an end that lies past the dashes of the last period is moved to
                    // the end of those dashes. For example, 95 - 80 = 15 is at least 10, so 90 is
                    // returned. An end inside the dash, such as endDist 85, drops back one skip to
                    // 80 - 30 = 50, the end of the previous dash. Without a skip, the period start
                    // of 80 is returned.
                    if (Stripe00HasSkip)
                    {
                        if ((endDist - startDist) >= (Stripe00Dash1 + Stripe00Dash2))
                            startDist += Stripe00Dash1 + Stripe00Dash2;
                        else
                            startDist -= Stripe00Skip;
                    }
                    return p.GetPointAtDist(startDist);
                case 1:
                    // Calculate stripe boundaries.
                    int seg1Length = Stripe01Dash1 + Stripe01Dash2 + Stripe01Skip;
                    if (seg1Length == 0 || Stripe01Solid)
                        return ePoint;
                    // Slots 1 to 5 repeat the slot 0 calculation, each with its own dash, skip and
                    // flag properties.
                    startDist = seg1Length * (Math.Floor(endDist / seg1Length));
                    if (Stripe01HasSkip)
                    {
                        if ((endDist - startDist) >= (Stripe01Dash1 + Stripe01Dash2))
                            startDist += Stripe01Dash1 + Stripe01Dash2;
                        else
                            startDist -= Stripe01Skip;
                    }
                    return p.GetPointAtDist(startDist);
                case 2:
                    // Calculate stripe boundaries.
                    int seg2Length = Stripe02Dash1 + Stripe02Dash2 + Stripe02Skip;
                    if (seg2Length == 0 || Stripe02Solid)
                        return ePoint;
                    startDist = seg2Length * (Math.Floor(endDist / seg2Length));
                    if (Stripe02HasSkip)
                    {
                        if ((endDist - startDist) >= (Stripe02Dash1 + Stripe02Dash2))
                            startDist += Stripe02Dash1 + Stripe02Dash2;
                        else
                            startDist -= Stripe02Skip;
                    }
                    return p.GetPointAtDist(startDist);
                case 3:
                    // Calculate stripe boundaries.
                    int seg3Length = Stripe03Dash1 + Stripe03Dash2 + Stripe03Skip;
                    if (seg3Length == 0 || Stripe03Solid)
                        return ePoint;
                    startDist = seg3Length * (Math.Floor(endDist / seg3Length));
                    if (Stripe03HasSkip)
                    {
                        if ((endDist - startDist) >= (Stripe03Dash1 + Stripe03Dash2))
                            startDist += Stripe03Dash1 + Stripe03Dash2;
                        else
                            startDist -= Stripe03Skip;
                    }
                    return p.GetPointAtDist(startDist);
                case 4:
                    // Calculate stripe boundaries.
                    int seg4Length = Stripe04Dash1 + Stripe04Dash2 + Stripe04Skip;
                    if (seg4Length == 0 || Stripe04Solid)
                        return ePoint;
                    startDist = seg4Length * (Math.Floor(endDist / seg4Length));
                    if (Stripe04HasSkip)
                    {
                        if ((endDist - startDist) >= (Stripe04Dash1 + Stripe04Dash2))
                            startDist += Stripe04Dash1 + Stripe04Dash2;
                        else
                            startDist -= Stripe04Skip;
                    }
                    return p.GetPointAtDist(startDist);
                case 5:
                    // Calculate stripe boundaries.
                    int seg5Length = Stripe05Dash1 + Stripe05Dash2 + Stripe05Skip;
                    if (seg5Length == 0 || Stripe05Solid)
                        return ePoint;
                    startDist = seg5Length * (Math.Floor(endDist / seg5Length));
                    if (Stripe05HasSkip)
                    {
                        if ((endDist - startDist) >= (Stripe05Dash1 + Stripe05Dash2))
                            startDist += Stripe05Dash1 + Stripe05Dash2;
                        else
                            startDist -= Stripe05Skip;
                    }
                    return p.GetPointAtDist(startDist);
            }
            // A stripeIndex outside 0 to 5 keeps the picked end point.
            return ePoint;
        }

        /// <summary>
        /// This returns the part of p lying between the two points, whatever order they come in, by
        /// splitting p at both of them.
        /// </summary>
        private static Polyline GetPolylineFromCurveCount(Polyline p, Point3d sPoint, Point3d ePoint)
        {
            Point3dCollection point3DColl = new Point3dCollection();

            point3DColl.Add(sPoint);
            point3DColl.Add(ePoint);
            // GetSplitCurves returns one more piece than there are split points lying strictly
            // inside the polyline. A point on an end vertex, or two points that coincide, adds no
            // piece.
            DBObjectCollection dboc0 = p.GetSplitCurves(point3DColl);
            // With two interior split points the wanted run is the middle piece.
            if (dboc0.Count == 3)
                p = (Polyline)dboc0[1];
            else if (dboc0.Count == 2)
            {
                // Two pieces mean one point lies on an end of p. If that point is p's start, the
                // run is the first piece; if it is p's end, the run is the second piece.
                if (p.StartPoint == sPoint || p.StartPoint == ePoint)
                    p = (Polyline)dboc0[0];
                else if (p.EndPoint == sPoint || p.EndPoint == ePoint)
                    p = (Polyline)dboc0[1];
                else
                    p = (Polyline)dboc0[0];
            }
            else
                p = (Polyline)dboc0[0];
            return p;
        }

        #endregion //User Controls Support Methods

        #region RegApp and XData Methods
        /// <summary>
        /// This method gets an adhoc objects XData.
        /// </summary>
        /// <param name="entyId"></param>
        /// <returns>An array of TypedValue's which are the Xdata DXF codes and their values.</returns>
        public static TypedValue[] GetStripeXData(ObjectId entyId)
        {
            // The entity is opened even if it has been erased, because openErased is set to true.
            using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                Entity ent = (Entity)tr.GetObject(entyId, OpenMode.ForRead, true);
                ResultBuffer rb = ent.XData;
                // XData holds the groups of every registered application on the entity, not just
                // the stripe ones. The method returns null when the entity has none.
                return rb == null ? null : rb.AsArray();
            }
        }

        /// <summary>
        /// Prompts the user to select a striping object and iterates through its Xrecord values.
        /// </summary>
        [CommandMethod("FDOTSTRIPEXDATA")]
        public static void ReadStripeXData()
        {
            // The prompt starts on a fresh line, and the reject message only appears if allowed
            // classes are added to these options.
            PromptEntityOptions prEntOpt = new PromptEntityOptions(Environment.NewLine + "Select Stripe: ");
            prEntOpt.SetRejectMessage("Must select a stripe.");

            PromptEntityResult prEntRes = Active.Editor.GetEntity(prEntOpt);

            if (prEntRes.Status == PromptStatus.OK)
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // Focus is moved to the drawing view so the results print to the command line
                    // while the user keeps working in the drawing.
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    // The values come from the Xrecord named "PavementMarking" that
                    // AddStripeXrecord writes, read in GetXrecordValues' own transaction. The
                    // outer transaction makes no changes and is disposed without a commit.
                    TypedValue[] tvArray = GetXrecordValues(prEntRes.ObjectId, "PavementMarking");
                    if (tvArray == null)
                    {
                        Active.InfoMessage("No Xrecord values found.");
                        return;
                    }
                    List<TypedValue> tvList = tvArray.ToList();
                    int indexer = 0;
                    Active.InfoMessage(Environment.NewLine);

                    foreach (TypedValue tv in tvList)
                    {
                        // Each value is labelled with the PropertyNames entry at the same index.
                        // The thirteenth value that AddStripeXrecord stores has no entry and
                        // prints with an empty label.
                        string strval = String.Format("{0} {1}", indexer < PropertyNames.Count ? PropertyNames[indexer] : string.Empty, tv.ToString());
                        Active.InfoMessage(strval);
                        indexer++;
                    }
                }
            }
            else if (prEntRes.Status == PromptStatus.Cancel)
            { }
        }

        /// <summary>
        /// This is added to an adhoc object.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="pm"></param>
        /// <param name="alignmentName"></param>
        public static void AddStripeXrecord(ObjectId id, PavementMarking pm, string alignmentName)
        {
            try
            {
                // Thirteen Text values are written in the same order as SetStripeXData's first
                // group. Only the pay item id, description, layer, a BlockScale of "1.0" and the
                // alignment name are filled, and the thirteenth value is empty where the XData
                // carries UnitOfMeasure.
                ResultBuffer rb = new ResultBuffer();
                rb.Add(new TypedValue((int)DxfCode.Text, pm.PavementPayItem.attributes.Id));
                rb.Add(new TypedValue((int)DxfCode.Text, pm.PavementPayItem.attributes.Description));
                rb.Add(new TypedValue((int)DxfCode.Text, pm.PavementPayItem.attributes.Layer));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));

                //When you enable or disable you get the valuse "1" or "0".
                //I think this refers to the enabling of last columns cell editing.
                rb.Add(new TypedValue((int)DxfCode.Text, ""));

                //Similarly this seems to get a value once you enable or disable the cell.
                //But it calls this current value "Type" and the previous field "Method".
                //We're not really accessing these features in the DataGrid.
                rb.Add(new TypedValue((int)DxfCode.Text, ""));

                rb.Add(new TypedValue((int)DxfCode.Text, "1.0"));

                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, alignmentName));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                // The buffer is stored under the key "PavementMarking", which is the key that
                // ReadStripeXData passes to GetXrecordValues.
                XDataUtility.AddXrecord(id, "PavementMarking", rb);
            }
            catch (System.Exception e)
            {
                LogUtility.LogError("StripingUtilityDWG.AddPostXrecord(): " + e.Message);
            }
        }

        /// <summary>
        /// This method reads an xrecord on an autocad objects extension dictionary. It takes the ObjectID of the entity, and the xrecord.
        /// </summary>
        /// <param name="entId"></param>
        /// <param name="xrecordName"></param>
        /// <returns></returns>
        public static TypedValue[] GetXrecordValues(ObjectId entId, string xrecordName)
        {
            try
            {
                using (Transaction transaction = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // Erased entities are opened as well, because openErased is set to true.
                    Entity entity = (Entity)transaction.GetObject(entId, OpenMode.ForRead, true);
                    ObjectId xrecordCollectionId = entity.ExtensionDictionary;
                    // An entity with no extension dictionary has a null dictionary id, so it
                    // yields null without reading anything further.
                    if (xrecordCollectionId.IsNull || !xrecordCollectionId.IsValid)
                    {
                        transaction.Commit();
                        return null;
                    }
                    DBDictionary xrecordCollection = (DBDictionary)transaction.GetObject(xrecordCollectionId, OpenMode.ForRead);
                    // A dictionary that has no entry under xrecordName also yields null.
                    if (!xrecordCollection.Contains(xrecordName))
                    {
                        transaction.Commit();
                        return null;
                    }
                    Xrecord xrecord = (Xrecord)transaction.GetObject(xrecordCollection.GetAt(xrecordName), OpenMode.ForRead);
                    ResultBuffer xrecordData = xrecord.Data;
                    // The transaction only read data, so committing it before converting the
                    // buffer to an array changes nothing in the drawing.
                    transaction.Commit();
                    return xrecordData.AsArray();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.LogError("StripingUtilityDWG.GetXrecordValues(): " + e.Message);
            }
            // Reached only after an exception, which has already been logged, so any failure shows
            // up to callers as null, the same as a missing Xrecord.
            return null;
        }

        #endregion //RegApp and XData
    }
}
