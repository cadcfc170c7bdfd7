/*
 * Keeps six numbered stripe slots of dash, second-dash, skip, solid and has-skip values in static
 * properties, and uses them to trim a picked stretch of a curve so that it ends on a dash
 * boundary. InitStripeCorrectionProperties clears the slots, and SetDashAndSkipLengths2 or 3 with
 * SetSolidFlags and SetSkipFlags fill them. Only a later CreatePline call with isStriping set
 * reads them, through CalcFormula. CreatePline chains the exploded pieces of a curve into one
 * polyline and cuts it between the two points with GetPolylineFromCurveCount. The remaining
 * methods prompt for alignments or entities, write pay-item XData under three registered
 * application names, and read back XData and Xrecords. They also copy station or coordinate
 * strings into the user settings that match Program.guimode.
 */
extern alias PlaceBlockGroupCore;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace PavementMarkingToolsCore.Drawing
{
    public static partial class StripingUtilityDWG
    {
        #region stripe skip
        /// <summary>
        /// The members follow the same order as the key=value strings that SetStripeXData writes
        /// into the first XData group, from PayItem through StripeLength, so a member's position
        /// matches a string's position in that group.
        /// </summary>
        public enum Properites
        {
            PayItem, Description, Layer, Block, ComputeMethod, ComputeMethodType, QuantityFactor, BlockScale,
            BlockLibrary, CategoryPath, AlignmentName, adhoc, UnitOfMeasure, Side, Totallength, SkipLenth, StripeLength
        };

        //--------------------------------------------------------------------
        // Stripe Correction properties - Used for correcting user selected points to applied offset points for stripes
        // ALL COMBINATIONS OF PROPERTIES ARE NEEDED SINCE FIRST PROPERTIES CAN BE SKIP!!! FIRST TO BETWEEN PROPERTIES CAN BE SOLID!!!

        public static int Stripe00Dash1 { get; set; }
        /// <summary>
        /// Slot 00 sets the pattern: Dash1, Dash2 and Skip are whole-unit lengths that CalcFormula
        /// adds up to get one repeat cycle. HasSkip picks the cycle-snapping branch, and Solid
        /// makes CalcFormula return the end point unchanged.
        /// </summary>
        public static int Stripe00Dash2 { get; set; }
        public static int Stripe00Skip { get; set; }
        public static bool Stripe00HasSkip { get; set; }
        public static bool Stripe00Solid { get; set; }

        /// <summary>
        /// Slot 01 has the same five members as slot 00, and CalcFormula reads it when stripeIndex
        /// is 1.
        /// </summary>
        public static int Stripe01Dash1 { get; set; }
        public static int Stripe01Dash2 { get; set; }
        public static int Stripe01Skip { get; set; }
        public static bool Stripe01HasSkip { get; set; }
        public static bool Stripe01Solid { get; set; }

        /// <summary>
        /// Slot 02, read by CalcFormula case 2.
        /// </summary>
        public static int Stripe02Dash1 { get; set; }
        public static int Stripe02Dash2 { get; set; }
        public static int Stripe02Skip { get; set; }
        public static bool Stripe02HasSkip { get; set; }
        public static bool Stripe02Solid { get; set; }

        /// <summary>
        /// Slot 03, read by CalcFormula case 3.
        /// </summary>
        public static int Stripe03Dash1 { get; set; }
        public static int Stripe03Dash2 { get; set; }
        public static int Stripe03Skip { get; set; }
        public static bool Stripe03HasSkip { get; set; }
        public static bool Stripe03Solid { get; set; }

        /// <summary>
        /// Slot 04, read by CalcFormula case 4.
        /// </summary>
        public static int Stripe04Dash1 { get; set; }
        public static int Stripe04Dash2 { get; set; }
        public static int Stripe04Skip { get; set; }
        public static bool Stripe04HasSkip { get; set; }
        public static bool Stripe04Solid { get; set; }

        /// <summary>
        /// Slot 05, read by CalcFormula case 5, the last index any setter or CalcFormula handles.
        /// </summary>
        public static int Stripe05Dash1 { get; set; }
        public static int Stripe05Dash2 { get; set; }
        public static int Stripe05Skip { get; set; }
        public static bool Stripe05HasSkip { get; set; }
        public static bool Stripe05Solid { get; set; }

        #endregion stripe skip

        /// <summary>
        /// Parses three strings into Dash1, Dash2 and Skip of the slot chosen by stripeIndex. For
        /// example, {"10","5","30"} sets 10, 5 and 30, and a cycle of 45 in CalcFormula.
        /// </summary>
        public static void SetDashAndSkipLengths3(string[] matchArray, int stripeIndex)
        {
            // Shared out variable for every TryParse below; it is only read when TryParse returns
            // true.
            int value;

            // An index outside 0 to 5 matches no case, so nothing is written and the slots keep
            // their previous values.
            switch (stripeIndex)
            {
                case 0:
                    {
                        // A string that is not a whole number, such as "10.5" or empty, becomes 0
                        // rather than throwing. An array with fewer than three entries does throw
                        // IndexOutOfRangeException at the first missing index.
                        Stripe00Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe00Dash2 = int.TryParse(matchArray[1], out value) ? value : 0;
                        Stripe00Skip = int.TryParse(matchArray[2], out value) ? value : 0;
                        break;
                    }
                case 1:
                    {
                        Stripe01Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe01Dash2 = int.TryParse(matchArray[1], out value) ? value : 0;
                        Stripe01Skip = int.TryParse(matchArray[2], out value) ? value : 0;
                        break;
                    }
                case 2:
                    {
                        Stripe02Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe02Dash2 = int.TryParse(matchArray[1], out value) ? value : 0;
                        Stripe02Skip = int.TryParse(matchArray[2], out value) ? value : 0;
                        break;
                    }
                case 3:
                    {
                        Stripe03Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe03Dash2 = int.TryParse(matchArray[1], out value) ? value : 0;
                        Stripe03Skip = int.TryParse(matchArray[2], out value) ? value : 0;
                        break;
                    }
                case 4:
                    {
                        Stripe04Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe04Dash2 = int.TryParse(matchArray[1], out value) ? value : 0;
                        Stripe04Skip = int.TryParse(matchArray[2], out value) ? value : 0;
                        break;
                    }
                case 5:
                    {
                        Stripe05Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe05Dash2 = int.TryParse(matchArray[1], out value) ? value : 0;
                        Stripe05Skip = int.TryParse(matchArray[2], out value) ? value : 0;
                        break;
                    }
            }
        }

        /// <summary>
        /// Two-value form for patterns that have one dash and one skip: index 0 goes to Dash1 and
        /// index 1 to Skip. Dash2 is not touched, so it keeps whatever it held unless
        /// InitStripeCorrectionProperties zeroed it first.
        /// </summary>
        public static void SetDashAndSkipLengths2(string[] matchArray, int stripeIndex)
        {
            // Receives each parsed value; a failed parse stores 0 instead.
            int value;

            // Indexes outside 0 to 5 leave every slot as it was.
            switch (stripeIndex)
            {
                case 0:
                    {
                        // ["12","36"] gives Dash1 = 12 and Skip = 36. With Dash2 at 0 after a
                        // reset, CalcFormula then works with a 48-unit cycle.
                        Stripe00Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe00Skip = int.TryParse(matchArray[1], out value) ? value : 0;
                        break;
                    }
                case 1:
                    {
                        Stripe01Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe01Skip = int.TryParse(matchArray[1], out value) ? value : 0;
                        break;
                    }
                case 2:
                    {
                        Stripe02Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe02Skip = int.TryParse(matchArray[1], out value) ? value : 0;
                        break;
                    }
                case 3:
                    {
                        Stripe03Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe03Skip = int.TryParse(matchArray[1], out value) ? value : 0;
                        break;
                    }
                case 4:
                    {
                        Stripe04Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe04Skip = int.TryParse(matchArray[1], out value) ? value : 0;
                        break;
                    }
                case 5:
                    {
                        Stripe05Dash1 = int.TryParse(matchArray[0], out value) ? value : 0;
                        Stripe05Skip = int.TryParse(matchArray[1], out value) ? value : 0;
                        break;
                    }
            }
        }

        /// <summary>
        /// Returns all six slots to zero lengths with both flags false. In this state CalcFormula
        /// returns the end point unchanged for every index, because each cycle sums to 0.
        /// </summary>
        public static void InitStripeCorrectionProperties()
        {
            // Reset slot 00 first, then the same pattern follows for slots 01 through 05.
            Stripe00Dash1 = 0;
            Stripe00Dash2 = 0;
            Stripe00Skip = 0;
            Stripe00HasSkip = false;
            Stripe00Solid = false;

            Stripe01Dash1 = 0;
            Stripe01Dash2 = 0;
            Stripe01Skip = 0;
            Stripe01HasSkip = false;
            Stripe01Solid = false;

            Stripe02Dash1 = 0;
            Stripe02Dash2 = 0;
            Stripe02Skip = 0;
            Stripe02HasSkip = false;
            Stripe02Solid = false;

            Stripe03Dash1 = 0;
            Stripe03Dash2 = 0;
            Stripe03Skip = 0;
            Stripe03HasSkip = false;
            Stripe03Solid = false;

            Stripe04Dash1 = 0;
            Stripe04Dash2 = 0;
            Stripe04Skip = 0;
            Stripe04HasSkip = false;
            Stripe04Solid = false;

            Stripe05Dash1 = 0;
            Stripe05Dash2 = 0;
            Stripe05Skip = 0;
            Stripe05HasSkip = false;
            Stripe05Solid = false;
        }

        //--------------------------------------------------------------------
        public static void SetSolidFlags(int stripeIndex)
        {
            // Index values outside 0 to 5 are ignored.
            switch (stripeIndex)
            {
                case 0:
                    {
                        Stripe00Solid = true;
                        break;
                    }
                case 1:
                    {
                        Stripe01Solid = true;
                        break;
                    }
                case 2:
                    {
                        Stripe02Solid = true;
                        break;
                    }
                case 3:
                    {
                        Stripe03Solid = true;
                        break;
                    }
                case 4:
                    {
                        Stripe04Solid = true;
                        break;
                    }
                case 5:
                    {
                        Stripe05Solid = true;
                        break;
                    }
            }
        }

        /// <summary>
        /// Turns on the has-skip branch for one slot. With it false, CalcFormula snaps back to the
        /// start of the current cycle; with it true, the end lands at the end of a dash.
        /// </summary>
        public static void SetSkipFlags(int stripeIndex)
        {
            // Indexes outside 0 to 5 change nothing; only InitStripeCorrectionProperties sets the
            // flag back to false.
            switch (stripeIndex)
            {
                case 0:
                    {
                        Stripe00HasSkip = true;
                        break;
                    }
                case 1:
                    {
                        Stripe01HasSkip = true;
                        break;
                    }
                case 2:
                    {
                        Stripe02HasSkip = true;
                        break;
                    }
                case 3:
                    {
                        Stripe03HasSkip = true;
                        break;
                    }
                case 4:
                    {
                        Stripe04HasSkip = true;
                        break;
                    }
                case 5:
                    {
                        Stripe05HasSkip = true;
                        break;
                    }
            }
        }
        #region stripe line elements

        /// <summary>
        /// Returns at once when no route entity is given.
        /// </summary>
        public static void DrawLineElementStripes(Entity routeLine, Point3d offsetPoint, int graphicGroup, bool freeForm = false)
        {
            if (routeLine == null) return;


            // Each slot's layer name comes from that stripe's pay-item attributes, or an empty
            // string when the Program.StripeNN slot is null.
            string layer0 = Program.Stripe00 == null ? string.Empty : Program.Stripe00.PavementPayItem.attributes.Layer;
            string layer1 = Program.Stripe01 == null ? string.Empty : Program.Stripe01.PavementPayItem.attributes.Layer;
            string layer2 = Program.Stripe02 == null ? string.Empty : Program.Stripe02.PavementPayItem.attributes.Layer;
            string layer3 = Program.Stripe03 == null ? string.Empty : Program.Stripe03.PavementPayItem.attributes.Layer;
            string layer4 = Program.Stripe04 == null ? string.Empty : Program.Stripe04.PavementPayItem.attributes.Layer;
            string layer5 = Program.Stripe05 == null ? string.Empty : Program.Stripe05.PavementPayItem.attributes.Layer;


            // One entity list per stripe slot, matching the six layer names above.
            List<Entity> leftgraphics0 = new List<Entity>();
            List<Entity> leftgraphics1 = new List<Entity>();
            List<Entity> leftgraphics2 = new List<Entity>();
            List<Entity> leftgraphics3 = new List<Entity>();
            List<Entity> leftgraphics4 = new List<Entity>();
            List<Entity> leftgraphics5 = new List<Entity>();

        }

        //---------------------------------------------------------------------
        #endregion

        //--------------------------------------------------------------------
        // Gets the distance along the curve at the offset point picked by the user
        //--------------------------------------------------------------------
        public static double GetOffsetDistanceFromPointToCurve(Button button, Curve curveEntity, out Point3d lastpoint)
        {
            // The monitor is given the curve before GetOffset is called. The point GetOffset
            // returns is turned into a distance along the curve, measured from the curve's start.
            PointMonitorEventHandlers monitor = new PointMonitorEventHandlers();
            monitor.CurveEntity = curveEntity;
            double distonCurve = curveEntity.GetDistAtPoint(monitor.GetOffset());
            // The cursor position the monitor recorded is returned to the caller alongside the
            // distance.
            lastpoint = monitor.LastCursorPoint;
            return distonCurve;
        }

        //--------------------------------------------------------------------
        // Uses a click on a curve to get the point, handling the events for you
        //--------------------------------------------------------------------
        public static Point3d ReadPointFromCurve(Curve curveEntity)
        {
            // Delegates the click handling and the projection onto the curve to
            // PointMonitorEventHandlers.GetPointOnCurve.
            PointMonitorEventHandlers monitor = new PointMonitorEventHandlers();
            return monitor.GetPointOnCurve(curveEntity);
        }


        //---------------------------------------------------------------------
        // Gets a point using the Editor.GetPoint user selection method
        //---------------------------------------------------------------------
        /// <summary>
        /// Intelligently get the point for the user - using Editor.GetPoint user selection method
        /// </summary>
        /// <param name="tr"> is just not used, just added to help tell the user they will need a transaction before calling this method</param>
        /// <param name="message">optional will change the displayed message to the user</param>
        /// <returns>Point3d selected by point</returns>
        public static Point3d GetPoint(Transaction tr, string message)
        {
            // The leading newline makes the prompt start on a new command-line row.
            PromptPointOptions pointoptions = new PromptPointOptions("\n" + message);
            // The picked point is taken from the prompt result's Value.
            PromptPointResult pointResult = Active.Editor.GetPoint(pointoptions);
            return pointResult.Value;
        }
        //---------------------------------------------------------------------

        /// <summary>
        /// Finds and if needed creates regApp records for the names specified
        /// </summary>
        /// <param name="regAppNames"></param>
        public static void AddRegAppTableRecord(List<string> regAppNames)
        {
            // Any failure while opening or writing the table is logged and swallowed, so callers
            // such as SetStripeXData carry on afterwards.
            try
            {
                // An open-close transaction opens the table only while it is being written, and
                // the registrations take effect on Commit.
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // Open the Registered Application table in write mode
                    RegAppTable rat;
                    // Write mode is needed because new records may be added inside the loop.
                    rat = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);

                    // Names that are already registered are skipped, so calling this again with
                    // the same list adds nothing.
                    foreach (string regAppName in regAppNames)
                    {
                        // Check to see if the record exists
                        if (!rat.Has(regAppName))
                        {
                            // Create our new symbol table record...
                            RegAppTableRecord ratr = new RegAppTableRecord();
                            // The record is named before it goes into the table, which identifies
                            // it by that name.
                            ratr.Name = regAppName;

                            // Add the new symbol table record to the
                            // Registered Application application table...
                            rat.Add(ratr);
                            // This tells the transaction about the new record, so it is kept on
                            // Commit rather than left out.
                            tr.AddNewlyCreatedDBObject(ratr, true);


                        }
                    }
                    // Commit the changes and dispose of the transaction
                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                // The exception is only logged; nothing tells the caller that registration failed.
                Common.LogUtility.LogEx(ex);
            }
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Adds the object to the stripe's layer, because some object snaps will no longer work if not.
        /// </summary>
        /// <param name="stripe"></param>
        /// <param name="polyline"></param>
        /// <param name="tr"></param>
        public static void AddLayerToStripe(PavementMarking stripe, ref Polyline polyline, Transaction tr)
        {
            // A null layer name leaves the polyline on its current layer.
            if (stripe.PavementPayItem.attributes.Layer != null)
            {
                // Read access is enough because the table is only searched here, never changed.
                LayerTable lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                // A layer name that is missing from the drawing is ignored rather than created.
                if (lt.Has(stripe.PavementPayItem.attributes.Layer)) polyline.Layer = stripe.PavementPayItem.attributes.Layer;
            }
        }

        /// <summary>
        /// Sets colour, lineweight and linetype to follow the layer, so the stripe takes its look
        /// from the layer AddLayerToStripe chose.
        /// </summary>
        public static void AddSymbologyToPolyLine(ref Polyline polyline)
        {
            // Colour index 256 is the ByLayer colour.
            polyline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
            polyline.LineWeight = LineWeight.ByLayer; // Autodesk.AutoCAD.DatabaseServices.
            polyline.Linetype = "ByLayer";
            // Plinegen makes the linetype pattern run on through the vertices instead of
            // restarting at each one, which keeps dashes even along a polyline with many segments.
            polyline.Plinegen = true;
        }
        //---------------------------------------------------------------------
        // Convenience method for getting the correct list of objects
        public static List<PavementMarking> GetPavementMarkings(PavementMarking pm)
        {
            // Matches pm against the six Program.StripeNN slots in order and returns that slot's
            // control list. A pm that matches none of them, or only a later slot that also equals
            // an earlier one, gets StripingControlList0.
            if (pm == Program.Stripe00) return Program.StripingControlList0;
            else if (pm == Program.Stripe01) return Program.StripingControlList1;
            else if (pm == Program.Stripe02) return Program.StripingControlList2;
            else if (pm == Program.Stripe03) return Program.StripingControlList3;
            else if (pm == Program.Stripe04) return Program.StripingControlList4;
            else if (pm == Program.Stripe05) return Program.StripingControlList5;
            else return Program.StripingControlList0;
        }
        //---------------------------------------------------------------------
        // Convenience method for setting the xData of the elements
        public static void SetStripeXData(PavementMarking pm, ref ResultBuffer rb, string alignmentName, string side, string length)
        {
            // The whole build sits in one try block, so an exception part-way leaves rb holding
            // only the values added before it, and the error is only logged.
            try
            {
                // Alignment pavement payitem attributes - AName
                List<PavementMarking> controlLists = new List<PavementMarking>();

                // Basic Pay item Properties
                List<string> tv = new List<string>();
                // The seventeen key=value strings follow the order of the Properites enum. The
                // keys are spelled as in that enum, so readers that look them up by name must use
                // the same spelling.
                tv.Add("PayItem=" + pm.PavementPayItem.attributes.Id);
                tv.Add("Description=" + pm.PavementPayItem.attributes.Description);
                tv.Add("Layer=" + pm.PavementPayItem.attributes.Layer);
                tv.Add("Block=");
                tv.Add("ComputeMethod=");
                tv.Add("ComputeMethodType=");
                tv.Add("QuantityFactor=");
                tv.Add("BlockScale=1.0");
                tv.Add("BlockLibrary=");
                tv.Add("CategoryPath=");
                tv.Add("AlignmentName=" + alignmentName);           //get this from the user prompt
                tv.Add("adhoc=");
                tv.Add("UnitOfMeasure=" + Common.PayItemDBUtility.GetUnitOfMeasureFromAECMerge(pm.PavementPayItem.attributes.Id));
                tv.Add("Side="+side);                            // get this from the alignment calculation
                tv.Add("Totallength=" + length);                          // user prompted, or 0.00?
                // F4 always writes four decimals, so a skip length of 30 is stored as "30.0000"
                // and 12.5 as "12.5000".
                tv.Add("SkipLenth=" + pm.SkipLength.ToString("F4"));
                tv.Add("StripeLength=" + pm.StripeLength.ToString("F4"));


                // Need to add the proper RegApp names to the registered apps table
                List<string> regAppNames = new List<string>();
                // All three names are registered before rb is filled, because XData can only be
                // stored under application names that are already in the RegApp table.
                regAppNames.Add("ZalroRa");
                regAppNames.Add("AeccUiQTOEntityPayItemData");
                regAppNames.Add("AeccUiQTOPayItemFormulaParameters");
                AddRegAppTableRecord(regAppNames);


                // Each group starts with a RegAppName entry, and every value that follows belongs
                // to that application until the next RegAppName entry.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "ZalroRa"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, 12));
                foreach (string s in tv) rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, s));

                // The formula-parameters group holds a count followed by the pay-item Id.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOPayItemFormulaParameters"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)1));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pm.PavementPayItem.attributes.Id));


                // Because no RegAppName entry comes after this one, the additional pay-item
                // strings added below also belong to the AeccUiQTOEntityPayItemData group.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOEntityPayItemData"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)2));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pm.PavementPayItem.attributes.Id));

                // Additional pay items
                int stripeCount = 0;
                // The two counters start at 0 independently, so keys such as PayItems_0 can appear
                // once from Program.iStripes and again from the control list.
                int controlCount = 0;
                // When Program.iStripes is null, this block adds nothing and writing goes straight
                // on to the control list.
                if (Program.iStripes != null)
                {
                    foreach (PavementMarking stripe in Program.iStripes)
                    {
                        // Each additional pay item takes three strings: a PayItems_n label, then
                        // its Id and its Description, each after a tab.
                        rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, $"PayItems_{stripeCount}"));
                        rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, $"Additional Pay Item Id_{stripeCount}:\t" + stripe.Id));
                        rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, $"Additional Pay Item Description_{stripeCount}:\t" + stripe.Description));
                        stripeCount++;
                    }
                }

                // The control list is picked by which stripe slot pm is, with StripingControlList0
                // as the fallback for a pm that matches no slot.
                controlLists = GetPavementMarkings(pm);
                if (controlLists != null)
                {
                    foreach (PavementMarking control in controlLists)
                    {
                        rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, $"PayItems_{controlCount}"));
                        rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, $"Additional Pay Item Id_{controlCount}:\t" + control.Id));
                        rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, $"Additional Pay Item Description_{controlCount}:\t" + control.Description));
                        controlCount++;
                    }
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }

        }
        #region alignment prompting

        /// <summary>
        /// Prompts for one entity and reports through ref parameters: the curve, the alignment when
        /// the entity is one, the message from the selection, and whether it was an alignment.
        /// </summary>
        public static void PromptUserForAlignment(ref Curve curve, ref Alignment selAlignment, ref string entMessage, ref bool isAlignment)
        {
            try
            {
                // Cleared first, so an early return or an exception never leaves an isAlignment
                // value from an earlier call.
                isAlignment = false;
                //get an entity
                Document doc = Active.Document;
                // The document is locked for the prompt and the transaction, so this can run from
                // a modeless window as well as from a command.
                using (doc.LockDocument())
                {
                    using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
                    {
                        // Select centerline model element
                        string message = "Select an alignment";
                        // A null result means nothing was picked or the pick could not be
                        // processed; the method then returns and the transaction is disposed
                        // without Commit.
                        var se = PlaceBlockGroupCore::Common.PromptForEntityEndingEventHandler.GetEntity(doc, tr, message);
                        if (se == null)
                        {
                            Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                            return;
                        }
                        else
                        {
                            entMessage = se.Message;
                            // The explicit cast throws for a selected object that is not a curve.
                            // The catch below handles that case, while the null check that follows
                            // only handles a null object.
                            curve = (Curve)se.SelectedObject;
                        }

                        // Make sure that the selected entity was actually a curve
                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            return;
                        }

                        Active.InfoMessage("Curve Type = " + curve.GetType().ToString());
                        // The check looks at the runtime type name, so any type whose full name
                        // contains ".alignment", such as
                        // Autodesk.Civil.DatabaseServices.Alignment, counts as an alignment.
                        if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                        {
                            isAlignment = true;
                            // Cast curve as an alignment
                            selAlignment = curve as Alignment;
                        }
                        else
                        {
                            // A non-alignment curve is still returned through the curve parameter;
                            // only selAlignment and isAlignment stay unset.
                            Active.InfoMessage("Selected entity was not an alignment.");
                        }

                        // When the selection result sets Remove, the curve's id is recorded in
                        // Program.ExternalCollection.
                        if (se.Remove) Program.ExternalCollection.Add(curve.Id);
                        Active.InfoMessage("Selected " + entMessage);
                        // The chosen curve is highlighted on screen before the transaction is
                        // committed.
                        curve.Highlight();

                        tr.Commit();
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is shown to the user as well as logged, and the ref parameters keep
                // whatever was set before the failure.
                Active.InfoMessage("Could not select a reference entity.  - " + ex.Message);
                Common.LogUtility.LogEx(ex);
            }
        }

        //---------------------------------------------------------------------

        public static void PromptUserForEntity(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            // Works like PromptUserForAlignment, but accepts any curve and has no isAlignment
            // output; selAlignment is only set when the type name contains ".alignment".
            try
            {
                //get an entity
                Document doc = Active.Document;
                using (doc.LockDocument())
                {
                    using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
                    {
                        // Select centerline model element

                        string message = "Select an object";
                        // Uses the same selection helper as the alignment prompt, but with a
                        // general prompt message.
                        var se = PlaceBlockGroupCore::Common.PromptForEntityEndingEventHandler.GetEntity(doc, tr, message);
                        if (se == null)
                        {
                            Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                            tr.Dispose();
                            return;
                        }
                        else // got the entity and it was a curve
                        {
                            entMessage = se.Message;
                            curve = (Curve)se.SelectedObject;
                        }

                        // Make sure that the selected entity was actually a curve
                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            tr.Dispose();
                            return;
                        }

                        // The runtime type name is also echoed to the user here.
                        Active.InfoMessage("Curve Type = " + curve.GetType().ToString());
                        if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                            selAlignment = curve as Alignment;

                        // As in the alignment prompt, the Remove flag adds the curve's id to
                        // Program.ExternalCollection.
                        if (se.Remove) Program.ExternalCollection.Add(curve.Id);
                        Active.InfoMessage("Selected " + entMessage);
                        curve.Highlight();

                        tr.Commit();
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is logged and shown to the user; the caller gets no other signal that
                // it happened.
                Active.InfoMessage("Could not select a reference entity.  - " + ex.Message);
                Common.LogUtility.LogEx(ex);
            }
        }
        #endregion
        /// <summary>
        /// Stores the first element's id message in the settings field for the current GUI mode;
        /// any other mode writes nothing.
        /// </summary>
        public static void UpdateFirstUserControlValues(string message)
        {
            if (Program.guimode == Program.GuiMode.stripes)
                PavementMarkingToolsCore.Properties.Settings.Default.userStripeElementId = message;
            else if (Program.guimode == Program.GuiMode.separation)
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationElement1Id = message;
            else if (Program.guimode == Program.GuiMode.diverge)
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeElement1Id = message;
        }

        /// <summary>
        /// Stripes mode uses a single element, so only the separation and diverge modes store a
        /// second id.
        /// </summary>
        public static void UpdateSecondUserControlValues(string message)
        {
            if (Program.guimode == Program.GuiMode.stripes)
                return;
            else if (Program.guimode == Program.GuiMode.separation)
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationElement2Id = message;
            else if (Program.guimode == Program.GuiMode.diverge)
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeElement2Id = message;
        }

        /// <summary>
        /// An alignment takes precedence and shows its start and end stations. Otherwise the
        /// curve's end coordinates are shown, and when both are null nothing is written to
        /// settings.
        /// </summary>
        public static void FormatPointFieldContent(Alignment selAlignment, Curve curveEntity)
        {
            string startpointmessage = string.Empty;
            string endpointmessage = string.Empty;

            if (selAlignment != null)
            {
                // Stations use the custom format 00+00.00, with the + written as a literal. 1234.5
                // shows as 12+34.50, and 45.6 shows as 00+45.60.
                startpointmessage = string.Format("{0}", selAlignment.StartingStation.ToString("00+00.00"));
                endpointmessage = string.Format("{0}", selAlignment.EndingStation.ToString("00+00.00"));
            }
            else
            {
                if (curveEntity == null)
                {
                    return;
                }
                // The 0.## format keeps at most two decimals and drops trailing zeros, so X =
                // 12.345 shows as 12.35 and 12.0 shows as 12.
                startpointmessage = string.Format("({0}, {1}, {2})", curveEntity.StartPoint.X.ToString("0.##"), curveEntity.StartPoint.Y.ToString("0.##"), curveEntity.StartPoint.Z.ToString("0.##"));
                endpointmessage = string.Format("({0}, {1}, {2})", curveEntity.EndPoint.X.ToString("0.##"), curveEntity.EndPoint.Y.ToString("0.##"), curveEntity.EndPoint.Z.ToString("0.##"));
            }

            // The two strings go to the settings fields chosen by Program.guimode.
            AddPointMessageToGUI(startpointmessage, endpointmessage);
        }

        /// <summary>
        /// Writes both strings to the start and end settings for the current mode; a mode other
        /// than these three stores nothing.
        /// </summary>
        private static void AddPointMessageToGUI(string startpointmessage, string endpointmessage)
        {
            if (Program.guimode == Program.GuiMode.stripes)
            {
                PavementMarkingToolsCore.Properties.Settings.Default.userStripeStartPoint = startpointmessage;
                PavementMarkingToolsCore.Properties.Settings.Default.userStripeEndPoint = endpointmessage;
            }
            else if (Program.guimode == Program.GuiMode.separation)
            {
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationStartPoint = startpointmessage;
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationEndPoint = endpointmessage;
            }
            else if (Program.guimode == Program.GuiMode.diverge)
            {
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeStartPoint = startpointmessage;
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeEndPoint = endpointmessage;
            }
        }

        /// <summary>
        /// A point on an alignment is shown as a station; with no alignment it is shown as raw
        /// coordinates rounded to at most two decimals.
        /// </summary>
        public static string FormatPointString(Point3d selectedPoint, Alignment selAlignment)
        {
            // The station is the distance along the alignment plus its starting station. A start
            // of 1000 and a point 234.5 along gives 1234.5, shown as 12+34.50.
            if (selAlignment != null)
                return string.Format("{0}", (selAlignment.GetDistAtPoint(selectedPoint) + selAlignment.StartingStation).ToString("00+00.00"));
            else
                return string.Format("({0}, {1}, {2})", selectedPoint.X.ToString("0.##"), selectedPoint.Y.ToString("0.##"), selectedPoint.Z.ToString("0.##"));

        }

        /// <summary>
        /// Convenience overload that passes stripe index 0 with isStriping false, so the returned
        /// piece is never moved by CalcFormula.
        /// </summary>
        public static Polyline CreatePline(Curve c, Point3d startingpoint, Point3d endingpint)
        {
            return CreatePline(c, startingpoint, endingpint, 0, false);
        }

        /// <summary>
        /// Builds one polyline from the pieces of c, cuts it between the points on it closest to
        /// the two given points, and when striping may pull the far end back to a dash boundary.
        /// </summary>
        public static Polyline CreatePline(Curve c, Point3d startingpoint, Point3d endingpint, int stripeIndex, bool isStriping)
        {
            // Receives the pieces of c. When Explode throws, the whole curve is used as the only
            // piece, so the code below always has at least one entry.
            DBObjectCollection curveCollection = new DBObjectCollection();
            try
            {
                c.Explode(curveCollection);
            }
            catch
            {
                curveCollection.Add(c);
            }

            // The first piece starts the chain; its start and end become the first two vertices,
            // with its bulge on the first vertex.
            Curve tmp = (Curve)curveCollection[0];

            // Converting to 2D against the world XY plane keeps X and Y and drops Z, so the
            // polyline is built in that plane.
            Plane p = new Plane(new Point3d(0, 0, 0), Vector3d.ZAxis);

            Polyline ots = new Polyline();
            ots.AddVertexAt(ots.NumberOfVertices, tmp.StartPoint.Convert2d(p), Pline.BulgeFromCurve(tmp, false), 0, 0);                        //also create buldge at start.
            ots.AddVertexAt(ots.NumberOfVertices, tmp.EndPoint.Convert2d(p), 0, 0, 0);                                                       //get curve, and make it a line and convert it to a 2d point instead of 3d
            curveCollection.Remove(tmp);

            // Starting one above the current count lets the while loop run at least once. After
            // each pass the count is saved, and the loop stops when a pass removes nothing.
            int startingNumberOfPoints = curveCollection.Count + 1;
            Point3d ep = tmp.EndPoint;
            // Each pass finds one piece that touches the current end point ep and appends it.
            // Pieces that never touch the growing chain stay in the collection and are left out of
            // the polyline.
            while (curveCollection.Count > 0 && (curveCollection.Count < startingNumberOfPoints))
            {
                startingNumberOfPoints = curveCollection.Count;
                foreach (Curve selectedCurve in curveCollection)					//read through ALL of the curves, and eventually match them together.
                {
                    
                    // A piece can touch ep at either end. If its end point is the one that
                    // matches, it is walked backwards, and the true flag lets BulgeFromCurve
                    // return a bulge for the reversed direction.
                    if (selectedCurve.StartPoint == ep || selectedCurve.EndPoint == ep)
                    {
                        double bulge = Pline.BulgeFromCurve(selectedCurve, selectedCurve.EndPoint == ep);	//buldge calculations, because of the interpoints - lines
                        // The bulge goes on the last vertex already placed, because a polyline
                        // bulge describes the arc that leaves that vertex.
                        ots.SetBulgeAt(ots.NumberOfVertices - 1, bulge);
                        if (selectedCurve.StartPoint == ep) ep = selectedCurve.EndPoint; else ep = selectedCurve.StartPoint;

                        // add new point
                        ots.AddVertexAt(ots.NumberOfVertices, ep.Convert2d(p), 0, 0, 0);
                        // Breaking out right after Remove means the foreach never moves on over a
                        // collection that has just changed; the while loop starts a fresh scan.
                        curveCollection.Remove(selectedCurve);
                        break;
                    }
                }
            }
            //end result is a line we will have to split that calculation...

            Point3d cp1;
            // Both points are first projected onto the polyline. They are then ordered by distance
            // along it, so cp1 always comes before cp2 no matter which order the user picked them
            // in.
            Point3d cp2;
            // For example, a start pick that projects to 80 along the polyline and an end pick at
            // 20 are swapped, giving cp1 at 20 and cp2 at 80.
            if (ots.GetDistAtPoint(ots.GetClosestPointTo(startingpoint, false)) > ots.GetDistAtPoint(ots.GetClosestPointTo(endingpint, false)))
            {
                cp1 = ots.GetClosestPointTo(endingpint, false);
                cp2 = ots.GetClosestPointTo(startingpoint, false);
            }
            else
            {
                cp1 = ots.GetClosestPointTo(startingpoint, false);
                cp2 = ots.GetClosestPointTo(endingpint, false);
            }

            // This only needs to happen when specifically striping, or else you will get 3-4 iterations of the stripes
            if (isStriping && !StripeUtility.StripingMethodDrawPerpendicular && !StripeUtility.StripingMethodFreeform) cp2 = CalcFormula(ots, cp1, cp2, stripeIndex);

            //------------------------------
            // return polyline
            //------------------------------
            return GetPolylineFromCurveCount(ots, cp1, cp2);

        }


        #region new method calculations

        /// <summary>
        /// Moves ePoint back along the stretch from sPoint so that the stripe ends on a boundary of
        /// the repeating dash-and-skip cycle stored for stripeIndex.
        /// </summary>
        static Point3d CalcFormula(Polyline p, Point3d sPoint, Point3d ePoint, int stripeIndex)
        {
            // p is first cut down to the stretch between the two points, so distances below are
            // measured from sPoint rather than from the start of the whole polyline.
            p = GetPolylineFromCurveCount(p, sPoint, ePoint);
            double vertexDistanceFromStart = p.GetDistAtPoint(ePoint);
            double dist = 0.0;


            // Every case follows the same steps with its own slot's values; an index outside 0 to
            // 5 returns ePoint untouched.
            switch (stripeIndex)
            {
                case 0:
                    // The cycle is Dash1 + Dash2 + Skip. A zero cycle or a solid slot returns
                    // ePoint straight away, which also avoids dividing by zero in the next line.
                    int oneStabDash = Stripe00Dash1 + Stripe00Dash2 + Stripe00Skip;
                    if (oneStabDash == 0 || Stripe00Solid) return ePoint;
                    else dist = (oneStabDash * Math.Floor(vertexDistanceFromStart / oneStabDash));                  // Total Dist * # of rev = remaining 0-12
                    // With Dash1 = 10, Dash2 = 0 and Skip = 30, the cycle is 40. A length of 95
                    // gives floor(95/40) = 2, so dist = 80. Because 95 - 80 = 15 is at least 10,
                    // dist becomes 90, the end of the third dash.
                    if (Stripe00HasSkip && (vertexDistanceFromStart - dist >= (Stripe00Dash1 + Stripe00Dash2))) dist += Stripe00Dash1 + Stripe00Dash2;
                    else if (Stripe00HasSkip && Stripe00Skip != 0) dist -= Stripe00Skip;
                    // A length of 85 instead leaves 5, which is less than 10, so the else branch
                    // subtracts the skip: 80 - 30 = 50, the end of the second dash. Without
                    // HasSkip, dist stays at 80, the start of a cycle.
                    try
                    {
                        // A dist longer than the trimmed piece is not used, and the method falls
                        // through to the default return below.
                        if (dist <= p.Length) return p.GetPointAtDist(dist);
                    }
                    catch (Exception ex)
                    {
                        // A failed lookup at dist is logged rather than thrown, and the method
                        // then returns the fallback end point.
                        Common.LogUtility.Log("Unable to get point at distance = " + dist + $" from Stipe{stripeIndex}. Returning end of line.");
                    }
                    return ePoint;

                case 1:
                    // Same steps as case 0, using slot 01's lengths and flags.
                    int twoStabDash = Stripe01Dash1 + Stripe01Dash2 + Stripe01Skip;
                    if (twoStabDash == 0 || Stripe01Solid) return ePoint;
                    else dist = (twoStabDash * Math.Floor(vertexDistanceFromStart / twoStabDash));                  // Total Dist * # of rev = remaining 0-12
                    if (Stripe01HasSkip && (vertexDistanceFromStart - dist >= (Stripe01Dash1 + Stripe01Dash2))) dist += Stripe01Dash1 + Stripe01Dash2;
                    else if (Stripe01HasSkip && Stripe01Skip != 0) dist -= Stripe01Skip;
                    try
                    {
                        if (dist <= p.Length) return p.GetPointAtDist(dist);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.Log("Unable to get point at distance = " + dist + $" from Stipe{stripeIndex}. Returning end of line.");
                    }
                    return p.EndPoint;

                case 2:
                    // Same steps as case 0, using slot 02.
                    int threeStabDash = Stripe02Dash1 + Stripe02Dash2 + Stripe02Skip;
                    if (threeStabDash == 0 || Stripe02Solid) return ePoint;
                    else dist = (threeStabDash * Math.Floor(vertexDistanceFromStart / threeStabDash));                  // Total Dist * # of rev = remaining 0-12
                    if (Stripe02HasSkip && (vertexDistanceFromStart - dist >= (Stripe02Dash1 + Stripe02Dash2))) dist += Stripe02Dash1 + Stripe02Dash2;
                    else if (Stripe02HasSkip && Stripe02Skip != 0) dist -= Stripe02Skip;
                    try
                    {
                        if (dist <= p.Length) return p.GetPointAtDist(dist);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.Log("Unable to get point at distance = " + dist + $" from Stipe{stripeIndex}. Returning end of line.");
                    }
                    return p.EndPoint;

                case 3:
                    // Same steps as case 0, using slot 03.
                    int fourStabDash = Stripe03Dash1 + Stripe03Dash2 + Stripe03Skip;
                    if (fourStabDash == 0 || Stripe03Solid) return ePoint;
                    else dist = (fourStabDash * Math.Floor(vertexDistanceFromStart / fourStabDash));                  // Total Dist * # of rev = remaining 0-12
                    if (Stripe03HasSkip && (vertexDistanceFromStart - dist >= (Stripe03Dash1 + Stripe03Dash2))) dist += Stripe03Dash1 + Stripe03Dash2;
                    else if (Stripe03HasSkip && Stripe03Skip != 0) dist -= Stripe03Skip;
                    try
                    {
                        if (dist <= p.Length) return p.GetPointAtDist(dist);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.Log("Unable to get point at distance = " + dist + $" from Stipe{stripeIndex}. Returning end of line.");
                    }
                    return p.EndPoint;

                case 4:
                    // Same steps as case 0, using slot 04.
                    int fiveStabDash = Stripe04Dash1 + Stripe04Dash2 + Stripe04Skip;
                    if (fiveStabDash == 0 || Stripe04Solid) return ePoint;
                    else dist = (fiveStabDash * Math.Floor(vertexDistanceFromStart / fiveStabDash));                  // Total Dist * # of rev = remaining 0-12
                    if (Stripe04HasSkip && (vertexDistanceFromStart - dist >= (Stripe04Dash1 + Stripe04Dash2))) dist += Stripe04Dash1 + Stripe04Dash2;
                    else if (Stripe04HasSkip && Stripe04Skip != 0) dist -= Stripe04Skip;
                    try
                    {
                        if (dist <= p.Length) return p.GetPointAtDist(dist);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.Log("Unable to get point at distance = " + dist + $" from Stipe{stripeIndex}. Returning end of line.");
                    }
                    return p.EndPoint;

                case 5:
                    // Same steps as case 0, using slot 05.
                    int sixStabDash = Stripe05Dash1 + Stripe05Dash2 + Stripe05Skip;
                    if (sixStabDash == 0 || Stripe05Solid) return ePoint;
                    else dist = (sixStabDash * Math.Floor(vertexDistanceFromStart / sixStabDash));                  // Total Dist * # of rev = remaining 0-12
                    if (Stripe05HasSkip && (vertexDistanceFromStart - dist >= (Stripe05Dash1 + Stripe05Dash2))) dist += Stripe05Dash1 + Stripe05Dash2;
                    else if (Stripe05HasSkip && Stripe05Skip != 0) dist -= Stripe05Skip;
                    try
                    {
                        if (dist <= p.Length) return p.GetPointAtDist(dist);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.Log("Unable to get point at distance = " + dist + $" from Stipe{stripeIndex}. Returning end of line.");
                    }
                    return p.EndPoint;
                default:
                    return ePoint;
            }

        }

        //------------------------------------------------------------------------------------------------------------------------
        // needed for new format returns 

        private static Polyline GetPolylineFromCurveCount(Polyline p, Point3d sPoint, Point3d ePoint)
        {
            // The polyline is split at both points in one call, and the piece that lies between
            // them is picked from the results.
            Point3dCollection ptself3dcollection = new Point3dCollection();
            ptself3dcollection.Add(sPoint);
            ptself3dcollection.Add(ePoint);
            DBObjectCollection ticks = p.GetSplitCurves(ptself3dcollection);


            // Two interior points give three pieces, and the middle one is the stretch between
            // them. For example, cuts at 20 and 60 on a 100-long polyline give 0-20, 20-60 and
            // 60-100, and 20-60 is kept.
            if (ticks.Count == 3) p = (Polyline)ticks[1];
            else if (ticks.Count == 2) 						// 2 options, only if 1 point lays on the endpoint - ie create a subset polyline
            {
                // Two pieces mean one point sits on an end of p. If it is the start, the first
                // piece is the one that reaches the other point; if it is the end, the second
                // piece is.
                if (p.StartPoint == sPoint || p.StartPoint == ePoint)
                    p = (Polyline)ticks[0];
                else if (p.EndPoint == sPoint || p.EndPoint == ePoint)
                    p = (Polyline)ticks[1];
                else
                    p = (Polyline)ticks[0];
            }
            else p = (Polyline)ticks[0];


            // With one piece, both points sit on the ends of p, and the whole polyline comes back
            // as its only piece.
            return p;
        }
        #endregion


        /// <summary>
        /// Returns every XData group the entity carries, across all registered application names,
        /// or null when it has none.
        /// </summary>
        public static TypedValue[] GetStripeXData(ObjectId entyId)
        {
            using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                // The true argument also opens an erased entity instead of failing on it.
                Entity selEnty = (Entity)trans.GetObject(entyId, OpenMode.ForRead, true);

                // Select entity XData
                ResultBuffer Res = selEnty.XData;

                return Res == null ? null : Res.AsArray();
            }
        }

        /// <summary>
        /// Looks up a named Xrecord in the entity's extension dictionary. It returns null when
        /// there is no dictionary, when the name is missing, or when any step throws, and in that
        /// last case it logs the error first.
        /// </summary>
        public static TypedValue[] GetXrecordValues(ObjectId entId, string xrecordName)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Entity selEnty = (Entity)tr.GetObject(entId, OpenMode.ForRead, true);

                    // Get entity's extension dictionary
                    ObjectId extensionId = selEnty.ExtensionDictionary;
                    // Most entities have no extension dictionary, so a null or invalid id is
                    // treated as a normal "no data" result.
                    if (extensionId.IsNull || !extensionId.IsValid)
                    {
                        tr.Commit();
                        return null;
                    }
                    // Get entity's database extension
                    DBDictionary extensionData = (DBDictionary)tr.GetObject(extensionId, OpenMode.ForRead);

                    // Test for extension records
                    if (!extensionData.Contains(xrecordName))
                    {
                        tr.Commit();
                        return null;
                    }

                    // Open XRecord
                    Xrecord xrec = (Xrecord)tr.GetObject(extensionData.GetAt(xrecordName), OpenMode.ForRead);

                    // Get Xrecords' data buffer
                    ResultBuffer dataBuffer = xrec.Data;
                    // The data buffer was read from the record before Commit, and its array is
                    // returned after the transaction closes.
                    tr.Commit();
                    return dataBuffer.AsArray();
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogError("StripingUtilityDWG.GetXrecordValues(): " + ex.Message);
            }
            return null;
        }
    }
}
