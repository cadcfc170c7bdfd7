/*
 * Describes a pay item block and brings it into the active drawing. BuildPIBlock usually makes a
 * Block from a pay item and resolves its library DWG through GetCellLibraryPath. CopyBlockToLocal
 * must copy the definition from that library into the active drawing before PlaceBlock is called,
 * because PlaceBlock does nothing when the definition is missing. PlaceBlock then inserts a
 * model-space reference with rotation, scale and layer. It also attaches xdata built by SetXData,
 * which first registers its application names through AddRegAppTableRecord.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using Common.AECObjects;

using System;
using System.Collections.Generic;
using System.IO;

namespace Common;

[Serializable]
public class Block {
    #region Properties
    public string Id { get; set; }
    public string Name { get; set; }
    public string Description { get; set; }
    public Scale3d Scale { get; set; } = new Scale3d(1.0);
    /// <summary>
    /// Set by BuildPIBlock from GetCellLibraryPath, so it is an empty string when the pay item
    /// names no library.
    /// </summary>
    public string LibraryFilePath { get; set; }
    /// <summary>
    /// Layer name; PlaceBlock applies it only when the active drawing already has a layer of that
    /// name, and never creates one.
    /// </summary>
    public string Level { get; set; }
    public PayItem payitem { get; set; }
    public string UnitOfMeasure { get; set; }
    /// <summary>
    /// Held per instance, so SetXData writes the alignment name passed to this block's
    /// constructor.
    /// </summary>
    private string Alignmentname { get; set; }
    #endregion

    #region Constructors
    public Block() { }

    public Block(string alignmentname) {
        Alignmentname = alignmentname;
    }

    /// <summary>
    /// Uses Description, or Name when the description is blank, then appends the Id in parentheses
    /// if there is one. For example, Description "Arrow" with Id "A1" gives "Arrow (A1)". A blank
    /// Description with Name "ARROW" and an empty Id gives "ARROW".
    /// </summary>
    public string BlockDisplayMember 
    {
        get 
        {
           string displayName = string.Empty;
           
           if (!string.IsNullOrWhiteSpace(Description)){
            displayName = Description;
           }
           else
            displayName = Name;

           if (!string.IsNullOrWhiteSpace(Id)) {
                displayName = displayName + " (" + Id + ")" ;
           }
           
           return displayName;
        }
    }
	#endregion
	
	#region Methods
	/// <summary>
	/// Reads the library DWG into a separate in-memory database. If that database holds a
	/// non-anonymous, non-layout block named Name, the definition is cloned into the active
	/// drawing's block table while the document is locked. Returns true only when the clone ran; a
	/// missing block returns false, and a read or clone failure throws.
	/// </summary>
	public bool CopyBlockToLocal()
    {
        bool yes = false;

        //Working with blocks
        using Database sourceDb = new Database(false, true);
        // No password is given, and a missing or unreadable file throws here, outside the try
        // block, so this method does not log it.
        sourceDb.ReadDwgFile(LibraryFilePath, FileShare.Read, true, "");

        using (Active.Document.LockDocument())
        {
            //Get the blockdefinition to the source database
            ObjectIdCollection blockIds = new ObjectIdCollection();
            using (Transaction tr = sourceDb.TransactionManager.StartTransaction())
            {
                //Get the source block defintion
                BlockTable blockTable = (BlockTable)tr.GetObject(sourceDb.BlockTableId, OpenMode.ForRead);

                //look for the block defintion
                if (blockTable.Has(Name))
                {
                    using (BlockTableRecord blockVisitor = (BlockTableRecord)tr.GetObject(blockTable[Name], OpenMode.ForRead))
                    {
                        try
                        {
                            if (!blockVisitor.IsAnonymous && !blockVisitor.IsLayout)
                            {
                                if (String.Compare(blockVisitor.Name, Name, true) == 0)
                                {
                                    // Add the objectId to the collection which needs to be transfered later on
                                    IdMapping mapping = new IdMapping();
                                    blockIds.Add(blockVisitor.Id);
                                    // DuplicateRecordCloning.Replace overwrites any same-named
                                    // definition already in the active drawing, so running this
                                    // again refreshes the local copy from the library.
                                    sourceDb.WblockCloneObjects(blockIds, Active.Database.BlockTableId, mapping, DuplicateRecordCloning.Replace, false);
                                    yes = true;
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            // Logged and then rethrown so the caller still sees the failure; the
                            // finally block commits the source transaction either way.
                            LogUtility.LogEx(ex);
                            throw;
                        }
                        finally
                        {
                            //Clean up the transaction
                            tr.Commit();
                        }
                    }
                }
            }
        }

        return yes;
    }

    /// <summary>
    /// Appends three xdata groups to rb. The first uses the first app name and holds "Key=value"
    /// strings for the attributes, adhocs, alignment and unit. The next two use the third and then
    /// the second app name, each with a short code and the pay item Id. Any exception, such as a
    /// block with no pay item, is logged and swallowed, leaving rb with only what was added before
    /// it.
    /// </summary>
    public void SetXData(ref ResultBuffer rb)
    {
        try
        {
            List<string> appnames = new List<string>();
            List<string> values = new List<string>();

            values.Add("PayItem=" + payitem.attributes.Id);
            values.Add("Description=" + payitem.attributes.Description);
            values.Add("Layer=" + payitem.attributes.Layer);
            values.Add("Block=" + payitem.attributes.Block);
            values.Add("ComputeMethod=" + payitem.attributes.ComputeMethod);
            values.Add("ComputeMethodType=" + payitem.attributes.ComputeMethodType);
            values.Add("QuantityFactor=" + payitem.attributes.QuantityFactor);
            values.Add("BlockScale=" + payitem.attributes.BlockScale);
            values.Add("BlockLibrary=" + payitem.attributes.BlockLibrary);
            values.Add("CategoryPath=");
            values.Add("AlignmentName=" + Alignmentname);

            if (payitem.attributes.adhoc != null) {
                for (int i = 0; i < payitem.attributes.adhoc.Length; i++) {
                    // Each adhoc becomes one comma-joined string: Name "Width", Type "Real",
                    // Locked "No" and Value "6" give "adhoc=Width,Real,No,6".
                    values.Add("adhoc=" + payitem.attributes.adhoc[i].Name + "," + payitem.attributes.adhoc[i].Type + "," + payitem.attributes.adhoc[i].Locked + "," + payitem.attributes.adhoc[i].Value);
                }
            }

            // Add the Unit of Measure for this pay item to the xdata
            values.Add("UnitOfMeasure=" + UnitOfMeasure);
            // The order of this list is relied on below: index 0 heads the main group, then index
            // 2 and index 1 head the two Id groups. Every name is registered in the drawing before
            // the buffer is filled, because AutoCAD rejects xdata under an unregistered
            // application name.
            appnames.Add("ZalroRa");
            appnames.Add("AeccUiQTOEntityPayItemData");
            appnames.Add("AeccUiQTOPayItemFormulaParameters");

            //Add the required regAppTableRecord
            AddRegAppTableRecord(appnames);
            //Set the values to the blockreference
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, appnames[0]));
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, 12));
            foreach (string value in values) rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, value));
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, appnames[2]));
            // These integer codes are given as 16-bit integers, like the integer 12 above.
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)1));
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, payitem.attributes.Id));
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, appnames[1]));
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)2));
            rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, payitem.attributes.Id));
        }
        catch (System.Exception ex)
        {
            LogUtility.LogEx(ex);
        }
    }

    /// <summary>
    /// Opens the drawing's RegAppTable for write and adds a record for each name not already
    /// present; existing names are left as they are. It uses its own open-close transaction, not
    /// the caller's, and errors are only logged, not rethrown.
    /// </summary>
    public void AddRegAppTableRecord(List<string> regAppNames)
    {
        try
        {
            using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                RegAppTable rat = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);
                foreach (string regAppName in regAppNames)
                {
                    if (rat.Has(regAppName))
                    {
                    }
                    else
                    {
                        RegAppTableRecord regAppRecord = new RegAppTableRecord();
                        regAppRecord.Name = regAppName;
                        rat.Add(regAppRecord);
                        tr.AddNewlyCreatedDBObject(regAppRecord, true);
                    }
                }
                tr.Commit();
            }
        }
        catch (System.Exception ex)
        {
            LogUtility.LogEx(ex);
        }
    }

    /// <summary>
    /// Inserts a reference to the local definition named Name into model space at point and returns
    /// its id in objid. When Name is empty, or the active drawing has no definition of that name,
    /// nothing happens and objid is left unchanged, so CopyBlockToLocal has to run first.
    /// </summary>
    public void PlaceBlock(Point3d point, double rotation, ref ObjectId objid)
	{
        if (!string.IsNullOrEmpty(Name))
        {
            using (Active.Document.LockDocument())
            {

                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    BlockTable bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForWrite);
                    using (BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite))
                    {
                        // Check if the block exists in the current drawing's block table
                        if (bt.Has(Name))
                        {
                            btr.UpgradeOpen();
                        }
                        else
                        {
                            // Returning here disposes the transaction without a commit, so nothing
                            // is written.
                            return;
                        }

                        // Get the block definition
                        using (BlockTableRecord sourceBtr = (BlockTableRecord)tr.GetObject(bt[Name], OpenMode.ForRead))
                        {
                            // Create a new BlockReference
                            BlockReference br = new BlockReference(point, sourceBtr.ObjectId);

                            // Append the BlockReference to the current space
                            objid = btr.AppendEntity(br);
                            tr.AddNewlyCreatedDBObject(br, true);

                            // Set properties for the BlockReference
                            br.Rotation = rotation;
                            // Scale is never set by BuildPIBlock or CreateEmptyBlock, so their
                            // blocks keep the unit scale the property starts with.
                            br.ScaleFactors = Scale;

                            // Set the layer if it exists
                            if (!string.IsNullOrEmpty(Level))
                            {
                                LayerTable lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                                if (lt.Has(Level))
                                {
                                    br.Layer = Level;
                                }
                            }

                            // Set xdata
                            ResultBuffer rb = new ResultBuffer();
                            // SetXData swallows its own errors, so the reference is still placed
                            // even if its xdata could not be built.
                            SetXData(ref rb);
                            br.XData = rb;

                            // Commit the transaction
                            tr.Commit();
                        }
                    }
                }

            }
        }
	}

    /// <summary>
    /// Returns an empty string when the pay item names no block library. Otherwise the path is the
    /// Data\Blocks folder two levels above the folder of the assembly that defines PayItem. For
    /// example, an assembly in C:\X\A\B gives C:\X\Data\Blocks\ plus the library name. A missing
    /// file only raises a message box, and the path is still returned.
    /// </summary>
    public static string GetCellLibraryPath(PayItem payItem)
    {
        if (string.IsNullOrWhiteSpace(payItem.attributes.BlockLibrary))
        {
            return string.Empty;
        }
        else
        {
            string assemblyPath = payItem.GetType().Assembly.Location; // Get Assembly Path.
            string assemblyDirectory = Path.GetDirectoryName(assemblyPath); //Get Assembly Folder.
            string pavementMarkingToolsDirectory = System.IO.Directory.GetParent(System.IO.Directory.GetParent(assemblyDirectory).FullName).FullName;

            string blockPath = Path.Combine(pavementMarkingToolsDirectory, "Data\\Blocks\\" + payItem.attributes.BlockLibrary);
            if (!File.Exists(blockPath))
                System.Windows.MessageBox.Show($"GetCellLibraryPath() directory does not exist: {blockPath}");

            return blockPath;
        }
    }

    /// <summary>
    /// Fills a Block from the pay item's attributes; the unit of measure is looked up by the pay
    /// item Id through PayItemDBUtility.
    /// </summary>
    public static Block BuildPIBlock(PayItem payItem, string alignmentname)
    {
        return new Block(alignmentname)
        {
            payitem = payItem,

            Name = payItem.attributes.Block,

            LibraryFilePath = GetCellLibraryPath(payItem),

            Description = payItem.attributes.Description,

            Id = payItem.attributes.Id,

            Level = payItem.attributes.Layer,

            UnitOfMeasure = PayItemDBUtility.GetUnitOfMeasureFromAECMerge(payItem.attributes.Id)
        };
    }

    /// <summary>
    /// With an empty Name, PlaceBlock returns at once for this block; it has no pay item, library
    /// path or layer.
    /// </summary>
    public static Block CreateEmptyBlock(string alignmentname)
    {
        return new Block(alignmentname)
        {
            Id = string.Empty,
            Name = string.Empty,
            Description = string.Empty,
            UnitOfMeasure = string.Empty
        };
    }

    #endregion
}
