/*
 * Converts sign data stored by older releases into the current extension-dictionary form when a
 * drawing is first opened. Upgrade2016 scans model space once to sort block references, lines and
 * note labels, then upgrades each object separately. Legacy ";;"-separated extended data on blocks
 * becomes Panel or Post xrecords. Xrecords that point at other objects through soft pointer ids
 * are rewritten to hold handles, or removed when the target is gone. Every routine catches and
 * logs its own errors, so one damaged object does not stop the rest. Records already in the new
 * form fail the shape checks and are left as they are.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Common;

namespace APP.PeltelinSigns
{
    internal static class Upgrade
    {
        #region Upgrade2016
        internal static void Upgrade2016()
        {
            try
            {
                List<ObjectId> blockIds = new List<ObjectId>();
                List<ObjectId> lineIds = new List<ObjectId>();
                List<ObjectId> labelIds = new List<ObjectId>();

                // All ids are collected in one pass that ends before any object is changed, so
                // none of the upgrades below run while model space is being enumerated.
                GetIds(ref blockIds, ref lineIds, ref labelIds);

                foreach (ObjectId blockId in blockIds)
                {
                    UpgradeBlock(blockId);
                }

                foreach (ObjectId lineId in lineIds)
                {
                    UpgradeLineConnector(lineId);
                }

                foreach (ObjectId labelId in labelIds)
                {
                    UpgradeSign(labelId);
                }
            }
            catch (Exception ex_UpgradeBlockToXData)
            {
                LogUtility.Log("Upgrade - Upgrade2016: " + ex_UpgradeBlockToXData.Message);
            }
        }

        internal static void UpgradeBlock(ObjectId id)
        {
            try
            {
                // GetXData returns an empty string when no "peltelin.signs" entry exists and null
                // after an error. Both cases take this branch, which still upgrades the alignment
                // and connector xrecords.
                string xdata = GetXData(id);
                if (string.IsNullOrWhiteSpace(xdata))
                {
                    UpgradeBlockAlignment(id);
                    UpgradeBlockConnector(id);
                    return;
                }

                // StringSplitOptions.None keeps empty fields, so field positions stay fixed; for
                // example "a;;;;c" gives three fields, the middle one empty.
                string[] xdata_parsed = xdata.Split(new string[] { ";;" }, StringSplitOptions.None);

                // Field 15 marks a panel record and field 11 a post record, both compared after
                // lower-casing. A numeric field 0 means the 2016 layout, where the post type is a
                // digit code. Any other text means the 2017 layout, which stores the post type
                // name itself.
                if (xdata_parsed.Length > 15 && xdata_parsed[15].ToLower() == "panel")
                {
                    int x;
                    if (int.TryParse(xdata_parsed[0], out x))
                    {
                        Upgrade2016PanelXData(id, xdata_parsed);
                    }
                    else
                    {
                        Upgrade2017PanelXData(id, xdata_parsed);
                    }
                    // Clearing happens only after the new xrecord is written. Each converter
                    // catches its own errors, so the extended data is cleared only when a "Panel"
                    // xrecord is present afterwards.
                    if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                    {
                        ClearXData(id);
                    }
                }
                else if (xdata_parsed.Length > 11 && xdata_parsed[11].ToLower() == "post")
                {
                    // One converter handles post records, whatever field 0 holds.
                    Upgrade2016_2017PostXData(id, xdata_parsed);
                    ClearXData(id);
                }

                // Runs for every block, whether its extended data was a panel, a post, something
                // else or absent.
                UpgradeBlockAlignment(id);

                UpgradeBlockConnector(id);
            }
            catch (Exception ex_UpgradeBlock)
            {
                LogUtility.Log("Upgrade - Upgrade2016Block: " + ex_UpgradeBlock.Message);
            }
        }

        /// <summary>
        /// Builds the Panel xrecord from the 2016 layout: seven text values, the front flag, row,
        /// column and a 64-bit handle. These eleven values are written in the same order and types
        /// as Upgrade2017PanelXData uses, so both layouts yield the same record shape. On any error
        /// the exception is logged and no xrecord is added, which leaves the extended data in place
        /// for UpgradeBlock.
        /// </summary>
        internal static void Upgrade2016PanelXData(ObjectId id, string[] xdata_parsed)
        {
            try
            {
                string postType = string.Empty;
                // Codes "1", "2" and "3" map to named post types; any other value, including an
                // empty field, becomes "Minimum".
                if (xdata_parsed[0] == "1")
                {
                    postType = "Conventional";
                }
                else if (xdata_parsed[0] == "2")
                {
                    postType = "Expressway";
                }
                else if (xdata_parsed[0] == "3")
                {
                    postType = "Freeway";
                }
                else
                {
                    postType = "Minimum";
                }

                string rowAndColumn = xdata_parsed[13];
                bool isFront = true;
                // Only a leading 'F' means front; any other first character gives a back panel. An
                // empty field makes the index throw.
                if (rowAndColumn[0] == 'F')
                {
                    isFront = true;
                }
                else
                {
                    isFront = false;
                }
                // The first two characters are dropped and the rest is read as row, dash, column,
                // so a remainder of "2-3" gives row 2 and column 3. A missing dash makes Substring
                // throw on the -1 index, and a non-numeric part makes int.Parse throw; either way
                // no xrecord is written.
                rowAndColumn = rowAndColumn.Substring(2);
                int row = int.Parse(rowAndColumn.Substring(0, rowAndColumn.IndexOf("-")));
                rowAndColumn = rowAndColumn.Substring(rowAndColumn.IndexOf("-") + 1);
                int column = int.Parse(rowAndColumn);

                ResultBuffer rb = new ResultBuffer();
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[14]));  // assembly name
                rb.Add(new TypedValue((int)DxfCode.Text, postType));          // post type
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[1]));   // sheeting
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[2]));   // mounting
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[3]));   // ps number
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[4]));   // pages
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[5]));  // description
                rb.Add(new TypedValue((int)DxfCode.Bool, isFront));           // is front
                rb.Add(new TypedValue((int)DxfCode.Int32, row));              // panel row
                rb.Add(new TypedValue((int)DxfCode.Int32, column));           // panel column
                // Field 17 must exist, meaning at least 18 fields, or the read throws. A value
                // that does not parse is stored as handle 0, because TryParse sets its out value
                // to 0 on failure.
                long handle = 0;
                long.TryParse(xdata_parsed[17], out handle);
                rb.Add(new TypedValue((int)DxfCode.Int64, handle));  // block handle
                PeltelinSigns.AddXrecord(id, "Panel", rb);
            }
            catch (Exception ex_UpgradeBlockToXData)
            {
                LogUtility.Log("Upgrade - Upgrade2016PanelXData: " + ex_UpgradeBlockToXData.Message);
            }
        }

        internal static void Upgrade2016_2017PostXData(ObjectId id, string[] xdata_parsed)
        {
            try
            {
                // Fields 0 to 5 and field 10 are copied as text, with field 10 moved to second
                // place. Field 12 follows as a 64-bit handle, which is 0 when it does not parse.
                ResultBuffer rb = new ResultBuffer();
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[0]));   // sheeting
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[10]));   // post configuration
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[1]));   // impact dir
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[2]));   // length dir
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[3]));   // size
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[4]));   // size
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[5]));   // ps number
                long handle = 0;
                long.TryParse(xdata_parsed[12], out handle);
                rb.Add(new TypedValue((int)DxfCode.Int64, handle));  // block handle
                PeltelinSigns.AddXrecord(id, "Post", rb);
            }
            catch (Exception ex_UpgradeBlockToXData)
            {
                LogUtility.Log("Upgrade - Upgrade2016_2017PostXData: " + ex_UpgradeBlockToXData.Message);
            }
        }

        /// <summary>
        /// Converts an Alignment xrecord of exactly two values, whose second is a soft pointer id,
        /// into a single Handle value of the pointed alignment. If the pointed object is null,
        /// invalid or erased, the xrecord is erased and its dictionary entry removed. Records of
        /// any other shape, including the already converted one-value form, are left unchanged.
        /// </summary>
        internal static void UpgradeBlockAlignment(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference block = (BlockReference)trans.GetObject(id, OpenMode.ForWrite);
                    ObjectId extId = block.ExtensionDictionary;
                    // A block with no usable extension dictionary has nothing to convert.
                    if (extId.IsNull || !extId.IsValid || extId.IsErased || extId.IsEffectivelyErased)
                    {
                        trans.Commit();
                        return;
                    }

                    DBDictionary extDict = (DBDictionary)trans.GetObject(extId, OpenMode.ForWrite);
                    if (!extDict.Contains("Alignment"))
                    {
                        trans.Commit();
                        return;
                    }

                    Xrecord xRecord = (Xrecord)trans.GetObject(extDict.GetAt("Alignment"), OpenMode.ForWrite);
                    TypedValue[] values = xRecord.Data.AsArray();
                    if (values == null || values.Length != 2)
                    {
                        trans.Commit();
                        return;
                    }

                    if (values[1].TypeCode != (int)DxfCode.SoftPointerId)
                    {
                        trans.Commit();
                        return;
                    }

                    ObjectId checkId = (ObjectId)values[1].Value;
                    if (!checkId.IsNull && checkId.IsValid && !checkId.IsErased && !checkId.IsEffectivelyErased)
                    {
                        // The cast throws if the target is not a Civil 3D alignment; the error is
                        // logged before Commit is reached.
                        Autodesk.Civil.DatabaseServices.Alignment align = (Autodesk.Civil.DatabaseServices.Alignment)trans.GetObject(checkId, OpenMode.ForRead);

                        ResultBuffer rb = new ResultBuffer();
                        rb.Add(new TypedValue((int)DxfCode.Handle, align.Handle));
                        xRecord.Data = rb;
                    }
                    else
                    {
                        xRecord.Erase();
                        extDict.Remove("Alignment");
                    }
                    trans.Commit();
                }
            }
            catch (Exception ex_UpgradeBlockAlignment)
            {
                LogUtility.Log("Upgrade - UpgradeBlockAlignment: " + ex_UpgradeBlockAlignment.Message);
            }
        }

        /// <summary>
        /// Same shape check as the alignment upgrade, except the first value must be the text
        /// "panel" or "post". The result is written through PeltelinSigns.AddXrecord as a single
        /// Handle value, so the panel/post tag is not kept. Objects here are opened only for read;
        /// changes go through AddXrecord and RemoveXrecord.
        /// </summary>
        internal static void UpgradeBlockConnector(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference block = (BlockReference)trans.GetObject(id, OpenMode.ForRead);
                    ObjectId extId = block.ExtensionDictionary;
                    if (extId.IsNull || !extId.IsValid || extId.IsErased || extId.IsEffectivelyErased)
                    {
                        trans.Commit();
                        return;
                    }

                    DBDictionary extDict = (DBDictionary)trans.GetObject(extId, OpenMode.ForRead);
                    if (!extDict.Contains("Connector"))
                    {
                        trans.Commit();
                        return;
                    }

                    Xrecord xRecord = (Xrecord)trans.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead);
                    TypedValue[] values = xRecord.Data.AsArray();
                    if (values == null || values.Length != 2)
                    {
                        trans.Commit();
                        return;
                    }

                    // A first value that is not a string makes the cast throw, and the error is
                    // logged.
                    if ((string)values[0].Value != "panel" && (string)values[0].Value != "post")
                    {
                        trans.Commit();
                        return;
                    }

                    if (values[1].TypeCode != (int)DxfCode.SoftPointerId)
                    {
                        trans.Commit();
                        return;
                    }

                    ObjectId checkId = (ObjectId)values[1].Value;
                    if (!checkId.IsNull && checkId.IsValid && !checkId.IsErased && !checkId.IsEffectivelyErased)
                    {
                        ResultBuffer rb = new ResultBuffer();
                        rb.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(checkId)));
                        PeltelinSigns.AddXrecord(id, "Connector", rb);
                    }
                    else
                    {
                        PeltelinSigns.RemoveXrecord(id, "Connector");
                    }
                    trans.Commit();
                }
            }
            catch (Exception ex_UpgradeBlockConnector)
            {
                LogUtility.Log("Upgrade - UpgradeBlockConnector: " + ex_UpgradeBlockConnector.Message);
            }
        }

        /// <summary>
        /// Converts a line's Connector xrecord of the form "connector", soft pointer, soft pointer
        /// into four Handle values: null, the handle of the first pointed object, null, then the
        /// handle of the second. If either end is null, invalid or erased, the whole xrecord is
        /// removed. Records of any other length, such as the four-value result, are skipped.
        /// </summary>
        internal static void UpgradeLineConnector(ObjectId id)
        {
            try
            {
                TypedValue[] values = PeltelinSigns.GetXrecordValues(id, "Connector");
                if (values == null || values.Length != 3)
                {
                    return;
                }

                if ((string)values[0].Value != "connector")
                {
                    return;
                }

                if (values[1].TypeCode != (int)DxfCode.SoftPointerId || values[2].TypeCode != (int)DxfCode.SoftPointerId)
                {
                    return;
                }

                // checkId is the second pointer and checkId2 the first; they are written back in
                // their original order, checkId2's handle before checkId's.
                ObjectId checkId = (ObjectId)values[2].Value;
                ObjectId checkId2 = (ObjectId)values[1].Value;
                if (!checkId.IsNull && checkId.IsValid && !checkId.IsErased && !checkId.IsEffectivelyErased && !checkId2.IsNull && checkId2.IsValid && !checkId2.IsErased && !checkId2.IsEffectivelyErased)
                {
                    ResultBuffer rb = new ResultBuffer();
                    rb.Add(new TypedValue((int)DxfCode.Handle, null));
                    rb.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(checkId2)));
                    rb.Add(new TypedValue((int)DxfCode.Handle, null));
                    rb.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(checkId)));
                    PeltelinSigns.AddXrecord(id, "Connector", rb);
                }
                else
                {
                    PeltelinSigns.RemoveXrecord(id, "Connector");
                }
            }
            catch (Exception ex_UpgradeLineConnector)
            {
                LogUtility.Log("Upgrade - UpgradeLineConnector: " + ex_UpgradeLineConnector.Message);
            }
        }

        /// <summary>
        /// Converts a note label's Sign xrecord holding one soft pointer id into one Handle value
        /// of the pointed block reference, or removes the record when that block is gone. A record
        /// whose single value is already a Handle fails the type check and is left alone.
        /// </summary>
        internal static void UpgradeSign(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Autodesk.Civil.DatabaseServices.NoteLabel label = (Autodesk.Civil.DatabaseServices.NoteLabel)trans.GetObject(id, OpenMode.ForRead);
                    ObjectId extId = label.ExtensionDictionary;
                    if (extId == ObjectId.Null)
                    {
                        trans.Commit();
                        return;
                    }

                    DBDictionary extDict = (DBDictionary)trans.GetObject(extId, OpenMode.ForRead);
                    if (!extDict.Contains("Sign"))
                    {
                        trans.Commit();
                        return;
                    }

                    Xrecord xRecord = (Xrecord)trans.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead);
                    TypedValue[] values = xRecord.Data.AsArray();
                    if (values == null || values.Length != 1)
                    {
                        trans.Commit();
                        return;
                    }

                    if (values[0].TypeCode != (int)DxfCode.SoftPointerId)
                    {
                        trans.Commit();
                        return;
                    }

                    // The label, dictionary and xrecord are opened again for write only after the
                    // record is known to need converting, so skipped records are never opened for
                    // write.
                    Autodesk.Civil.DatabaseServices.NoteLabel label2 = (Autodesk.Civil.DatabaseServices.NoteLabel)trans.GetObject(id, OpenMode.ForWrite);
                    extDict = (DBDictionary)trans.GetObject(extId, OpenMode.ForWrite);
                    xRecord = (Xrecord)trans.GetObject(extDict.GetAt("Sign"), OpenMode.ForWrite);

                    ObjectId checkId = (ObjectId)values[0].Value;
                    if (!checkId.IsNull && checkId.IsValid && !checkId.IsErased && !checkId.IsEffectivelyErased)
                    {
                        // A target that is not a block reference makes this cast throw before
                        // Commit; the error is logged.
                        BlockReference block = (BlockReference)trans.GetObject(checkId, OpenMode.ForRead);

                        ResultBuffer rb = new ResultBuffer();
                        rb.Add(new TypedValue((int)DxfCode.Handle, block.Handle));
                        xRecord.Data = rb;
                    }
                    else
                    {
                        xRecord.Erase();
                        extDict.Remove("Sign");
                    }
                    trans.Commit();
                }
            }
            catch (Exception ex_UpgradeSign)
            {
                LogUtility.Log("Upgrade - UpgradeSign: " + ex_UpgradeSign.Message);
            }
        }
        #endregion

        #region Upgrade2017
        /// <summary>
        /// Builds the Panel xrecord from the 2017 layout. It differs from the 2016 converter only
        /// in taking the post type as text from field 0 and reading row and column as "row,column)"
        /// after the first two characters, so a remainder of "2,3)" gives row 2 and column 3. The
        /// value order and the handle rule match Upgrade2016PanelXData.
        /// </summary>
        internal static void Upgrade2017PanelXData(ObjectId id, string[] xdata_parsed)
        {
            try
            {
                string rowAndColumn = xdata_parsed[13];
                bool isFront = true;
                if (rowAndColumn[0] == 'F')
                {
                    isFront = true;
                }
                else
                {
                    isFront = false;
                }
                rowAndColumn = rowAndColumn.Substring(2);
                int row = int.Parse(rowAndColumn.Substring(0, rowAndColumn.IndexOf(",")));
                rowAndColumn = rowAndColumn.Substring(rowAndColumn.IndexOf(",") + 1);
                // The column ends at the first ')', and anything after it is ignored. Without a
                // ')', IndexOf returns -1 and Substring throws, so no xrecord is written.
                int column = int.Parse(rowAndColumn.Substring(0, rowAndColumn.IndexOf(")")));

                ResultBuffer rb = new ResultBuffer();
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[14]));   // assembly name
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[0]));   // post type
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[1]));   // sheeting
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[2]));   // mounting
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[3]));   // ps number
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[4]));   // pages
                rb.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[5]));  // description
                rb.Add(new TypedValue((int)DxfCode.Bool, isFront));           // is front
                rb.Add(new TypedValue((int)DxfCode.Int32, row));              // panel row
                rb.Add(new TypedValue((int)DxfCode.Int32, column));           // panel column
                long handle = 0;
                long.TryParse(xdata_parsed[17], out handle);
                rb.Add(new TypedValue((int)DxfCode.Int64, handle));  // block handle
                PeltelinSigns.AddXrecord(id, "Panel", rb);
            }
            catch (Exception ex_UpgradeBlockToXData)
            {
                LogUtility.Log("Upgrade - Upgrade2017PanelXData: " + ex_UpgradeBlockToXData.Message);
            }
        }
        #endregion

        #region General
        /// <summary>
        /// Sorts live model-space entities by DXF class name into block references (INSERT), lines
        /// (LINE) and Civil 3D general note labels. Anything else, and anything in paper space or
        /// inside block definitions, is not collected. The lists are filled in place, so after an
        /// error they hold whatever was collected up to that point, and the caller still processes
        /// it.
        /// </summary>
        private static void GetIds(ref List<ObjectId> blockIds, ref List<ObjectId> lineIds, ref List<ObjectId> labelIds)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable blockTable = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    foreach (ObjectId id in (BlockTableRecord)trans.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForRead))
                    {
                        if (!id.IsNull && id.IsValid && !id.IsErased && !id.IsEffectivelyErased)
                        {
                            if (id.ObjectClass.DxfName == "INSERT")
                            {
                                blockIds.Add(id);
                            }
                            else if (id.ObjectClass.DxfName == "LINE")
                            {
                                lineIds.Add(id);
                            }
                            else if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                            {
                                labelIds.Add(id);
                            }
                        }
                    }
                    trans.Commit();
                }
            }
            catch (Exception ex_GetBlockIds)
            {
                LogUtility.Log("Upgrade - GetIds: " + ex_GetBlockIds.Message);
            }
        }

        /// <summary>
        /// Opens the entity for read and delegates to GetXData(Entity). It returns an empty string
        /// if opening fails and passes through a null from that overload.
        /// </summary>
        public static string GetXData(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Entity entity = (Entity)trans.GetObject(id, OpenMode.ForRead);
                    string returnValue = GetXData(entity);
                    trans.Commit();
                    return returnValue;
                }
            }
            catch (Exception ex_HasXData)
            {
                LogUtility.Log("Commons - GetXData: " + ex_HasXData.Message);
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the value immediately after the "peltelin.signs" entry, or an empty string if
        /// that entry is missing or is the last one. Returns null only when an exception occurs.
        /// </summary>
        public static string GetXData(Entity ent)
        {
            try
            {
                string value = string.Empty;

                ResultBuffer rb = ent.XData;
                if (rb == null)
                {
                    return string.Empty;
                }
                bool found = false;
                // Every value's text is compared, not only application-name entries, and the first
                // match wins; the loop stops at the value right after it. A null Value makes
                // ToString throw, so the method returns null.
                foreach (TypedValue tv in rb)
                {
                    if (found)
                    {
                        value = tv.Value.ToString();
                        break;
                    }
                    if (tv.Value.ToString() == "peltelin.signs")
                    {
                        found = true;
                    }
                }
                rb.Dispose();

                return value;
            }
            catch (Exception ex_GetXData)
            {
                LogUtility.Log("Commons - GetXData: " + ex_GetXData.Message);
            }
            return null;
        }

        /// <summary>
        /// Replacing the extended data with a buffer holding only the "peltelin.signs" application
        /// name (group code 1001) removes that application's data and leaves other applications'
        /// data in place. An entity with no extended data returns without Commit, since nothing was
        /// changed.
        /// </summary>
        public static void ClearXData(ObjectId id)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Entity entity = (Entity)trans.GetObject(id, OpenMode.ForWrite);
                    if (entity.XData == null)
                    {
                        return;
                    }
                    entity.XData = new ResultBuffer(new TypedValue(1001, "peltelin.signs"));
                    trans.Commit();
                }
            }
            catch (Exception ex_ClearXData)
            {
                LogUtility.Log("Commons - GetXData: " + ex_ClearXData.Message);
            }
        }
        #endregion
    }
}
