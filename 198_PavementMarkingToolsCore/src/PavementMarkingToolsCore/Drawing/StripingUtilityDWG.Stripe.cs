using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Common;
using System;
using System.Collections.Generic;
using System.Linq;
using Alignment = Autodesk.Civil.DatabaseServices.Alignment;

namespace PavementMarkingToolsCore.Drawing
{
    /// <summary>
    /// The members of the intermediate tool's StripingUtilityDWG (196) that this copy lacks and that are called:
    /// the position names of the stripe's Xrecord, the three-value XData of a separation stripe, the
    /// FDOTSTRIPEXDATA command and the Xrecord it reads.
    /// </summary>
    public static partial class StripingUtilityDWG
    {
        public static List<string> PropertyNames = new List<string>() { "PayItem", "Description", "Layer", "Block", "ComputeMethod", "ComputeMethodType", "QuantityFactor", "BlockScale", "BlockLibrary", "CategoryPath", "AlignmentName", "adhoc" };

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

                valueList.Add("UnitOfMeasure=" + Common.PayItemDBUtility.GetUnitOfMeasureFromAECMerge(pm.PavementPayItem.attributes.Id));

                List<string> regAppNames = new List<string>();
                regAppNames.Add("ZalroRa");
                regAppNames.Add("AeccUiQTOEntityPayItemData");
                regAppNames.Add("AeccUiQTOPayItemFormulaParameters");
                // Each application name must exist in the RegApp table before XData can be
                // attached under it, so they are registered before the buffer is filled.
                StripingUtilityDWG.AddRegAppTableRecord(regAppNames);

                // Each group starts with its RegApp name. The integer that follows and the strings
                // after it belong to that application until the next RegApp name.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "ZalroRa"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, 12));
                foreach (string str in valueList)
                    rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, str));

                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOPayItemFormulaParameters"));
                // The value here is a 16-bit integer, as its code asks. The same holds for the
                // group below.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)1));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pm.PavementPayItem.attributes.Id));

                // AeccUiQTOEntityPayItemData only contains the PayItemNumber.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOEntityPayItemData"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)2));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pm.PavementPayItem.attributes.Id)); //PavtPayItem
            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Prompts the user to select a striping object and iterates through its Xrecord values.
        /// </summary>
        [CommandMethod("FDOTSTRIPEXDATA")]
        public static void ReadStripeXData()
        {
            PromptEntityOptions prEntOpt = new PromptEntityOptions(Environment.NewLine + "Select Stripe: ");
            prEntOpt.SetRejectMessage("Must select a stripe.");

            PromptEntityResult prEntRes = Active.Editor.GetEntity(prEntOpt);

            if (prEntRes.Status == PromptStatus.OK)
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    // The values come back in the order they were written, and each one is
                    // labelled by its position in PropertyNames.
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
                // The values are written in the same order as PropertyNames, because
                // ReadStripeXData labels each value only by its position.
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

                // This slot matches BlockScale, and its value of 1.0 matches the "BlockScale=1.0"
                // string written to the XData.
                rb.Add(new TypedValue((int)DxfCode.Text, "1.0"));

                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, alignmentName));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                rb.Add(new TypedValue((int)DxfCode.Text, ""));
                // The record is stored under the "PavementMarking" name, and GetXrecordValues and
                // ReadStripeXData look it up by that exact key.
                XDataUtility.AddXrecord(id, "PavementMarking", rb);
            }
            catch (System.Exception e)
            {
                LogUtility.LogError("StripingUtilityDWG.AddPostXrecord(): " + e.Message);
            }
        }

    }
}
