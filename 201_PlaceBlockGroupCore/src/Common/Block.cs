/*
 * Turns a pay item into a placeable block. BuildPIBlock fills a Block from a PayItem's attributes
 * and library path. CopyBlockToLocal brings the named definition from the library drawing into the
 * active drawing. PlaceBlock then inserts a reference into model space and tags it with pay-item
 * XData through SetXData. PlaceBlock does nothing unless the definition is already in the active
 * drawing, so for a block not yet defined there the copy has to come first. CopyBlockToLocal and
 * PlaceBlock each lock the active document and work in their own transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Xml.Serialization;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System.Windows.Forms;
using Autodesk.AutoCAD.Geometry;

using AcCm = Autodesk.AutoCAD.Colors;

using AD = Autodesk.AutoCAD;
using ADDS = Autodesk.AutoCAD.DatabaseServices;

using AD_AF = Autodesk.AutoCAD.ApplicationServices;
using AD_AFC = Autodesk.AutoCAD.ApplicationServices.Core;

using GeoPoint = Autodesk.AutoCAD.Geometry.Point3d;
using GeoPoint3dCollection = Autodesk.AutoCAD.Geometry.Point3dCollection;


using AcAp = Autodesk.AutoCAD.ApplicationServices.Application;
using ACET = Autodesk.Civil.ApplicationServices;
using PlaceBlockGroupCore;
using Common.AECObjects;

namespace Common
{
    /// <summary>
    /// One placeable pay-item block. Each Block keeps the alignment name given to its
    /// constructor and writes that name.
    /// </summary>
    [Serializable()]
    public class Block
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string LibraryFilePath { get; set; }
        public string Level { get; set; }
        public PayItem payitem { get; set; }
        public string UnitOfMeasure { get; set; }
        /// <summary>
        /// Written only by the constructor and read by SetXData, which stores it as the
        /// AlignmentName entry.
        /// </summary>
        private string Alignmentname { get; set; }
        
        /// <summary>
        /// Text for list display: the description, or Name when the description is blank or
        /// whitespace, followed by the Id in parentheses when there is one. Example: Description
        /// "Curb" with Id "123" gives "Curb (123)"; no description, Name "C1" and no Id gives "C1".
        /// </summary>
        public string BlockDisplayMember
        {
            get
            {
                string display = string.Empty;
                if (string.IsNullOrWhiteSpace(Description) == false && string.IsNullOrEmpty(Description) == false)
                {
                    display = Description;
                }
                else
                {
                    display = Name;
                }
                if (string.IsNullOrWhiteSpace(Id) == false && string.IsNullOrEmpty(Id) == false)
                {
                    display = display + " (" + Id + ")";
                }
                return display;
            }
        }
        /// <summary>
        /// Starts at uniform scale 1; PlaceBlock applies it to each reference it creates.
        /// </summary>
        public Scale3d Scale { get; set; } = new Scale3d(1.0);

        //Copy block from library
        public bool CopyBlockToLocal()
        {
            // Returns true only when the library drawing has a block that is neither anonymous nor
            // a layout and whose name equals Name, ignoring case. Otherwise it returns false and
            // copies nothing.
            bool success = false;
            // The side database is disposed when the copy is done.
            using (Database locDb = new Database(false, true))
            {
            // Reads the library drawing into a side database without opening it in the editor; a
            // missing or unreadable file throws here, before the document is locked.
            locDb.ReadDwgFile(this.LibraryFilePath, System.IO.FileShare.Read, true, string.Empty);

            using (Active.Document.LockDocument())
            {
                ObjectIdCollection blocksToGet = new ObjectIdCollection();
                using (Transaction loctr = locDb.TransactionManager.StartTransaction())
                {
                    BlockTable loctbl = (BlockTable)loctr.GetObject(locDb.BlockTableId, OpenMode.ForRead, false);
                    if (loctbl.Has(this.Name))
                    {
                        using (BlockTableRecord rec = (BlockTableRecord)loctr.GetObject(loctbl[this.Name], OpenMode.ForRead))
                        {
                            try
                            {
                                if (rec.IsAnonymous == false &&
                                    rec.IsLayout == false && string.Compare(rec.Name, Name, true) == 0)
                                {
                                    // WblockCloneObjects copies the definition, together with what
                                    // it references, into the active drawing's block table.
                                    // Replace overwrites any existing definition of the same name,
                                    // so references already placed show the library version.
                                    IdMapping mapping = new IdMapping();
                                    blocksToGet.Add(rec.Id);
                                    locDb.WblockCloneObjects(blocksToGet, Active.Database.BlockTableId, mapping, DuplicateRecordCloning.Replace, false);
                                    success = true;
                                }
                            }
                            catch (System.Exception e)
                            {
                                // Logged and rethrown, so the caller still sees the failure.
                                LogUtility.LogEx(e);
                                throw;
                            }
                            finally
                            {
                                // Also runs after a failure; this transaction only reads the side
                                // database, so committing it changes nothing there.
                                loctr.Commit();
                            }
                        }
                    }
                }
            }
            }
            return success;
        }
        //sets the xdata to the entity
        public  void SetXData(ref ResultBuffer rb)
        {
            // Needs payitem and its attributes to be set. With a null payitem the first Add
            // throws, the empty catch swallows the exception, and rb is left as the caller passed
            // it.
            try
            {
                // Each Key=Value entry becomes one ASCII string in the first XData group, the one
                // under ZalroRa.
                List<string> xData = new List<string>();
                //XData can not ben more than 256 chars
                xData.Add("PayItem=" + payitem.attributes.Id);
                xData.Add("Description=" + payitem.attributes.Description);
                xData.Add("Layer=" + payitem.attributes.Layer);
                xData.Add("Block=" + payitem.attributes.Block);
                xData.Add("ComputeMethod=" + payitem.attributes.ComputeMethod);
                xData.Add("ComputeMethodType=" + payitem.attributes.ComputeMethodType);
                xData.Add("QuantityFactor=" + payitem.attributes.QuantityFactor);
                xData.Add("BlockScale=" + payitem.attributes.BlockScale);
                xData.Add("BlockLibrary=" + payitem.attributes.BlockLibrary);
                // CategoryPath is always written with an empty value.
                xData.Add("CategoryPath=");
                xData.Add("AlignmentName=" + Alignmentname);
                // The loop condition checks for a null array, so a pay item without Adhocs adds no
                // entries. Each adhoc becomes one string of Name, Type, Locked and Value joined by
                // commas, for example adhoc=Width,Double,True,3.5.
                for (int i = 0; payitem.attributes.adhoc != null && i < payitem.attributes.adhoc.Length; i++)
                {
                    xData.Add("adhoc=" + payitem.attributes.adhoc[i].Name
                        + "," + payitem.attributes.adhoc[i].Type
                        + "," + payitem.attributes.adhoc[i].Locked
                        + "," + payitem.attributes.adhoc[i].Value);
                }
                // When the pay item is missing from Program.aecdb, the unit of measure already set
                // is kept.
                UnitOfMeasure = Program.aecdb.payItems.Where(p => p.payItemID.ID == payitem.attributes.Id).FirstOrDefault()?.unitOfMeasure.units ?? UnitOfMeasure;
                xData.Add("UnitOfMeasure=" + UnitOfMeasure);

                // An application name must be in the drawing's RegAppTable before XData that uses
                // it is attached, or the assignment fails. For that reason all three names are
                // registered before any of them is added to rb.
                List<string> regAppNames = new List<string>();
                regAppNames.Add("ZalroRa");
                regAppNames.Add("AeccUiQTOEntityPayItemData");
                regAppNames.Add("AeccUiQTOPayItemFormulaParameters");
                this.AddRegAppTableRecord(regAppNames);

                //Add XData
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "ZalroRa"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, 12));
                foreach (string xd in xData)
                {
                    rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, xd));
                }

                //Add AeccUiQTOPayItemFormulaParameters
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOPayItemFormulaParameters"));
                // The other two groups each hold only the pay item Id after their integer value,
                // so a placed reference carries three XData groups in all.
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)1));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, payitem.attributes.Id));

                //Add AeccUiQTOEntityPayItemData
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AeccUiQTOEntityPayItemData"));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataInteger16, (short)2));
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, payitem.attributes.Id));
            }
            catch
            {
            }
        }
        //Add regapp table records
        public void AddRegAppTableRecord(List<string> regAppNames)
        {
            // Opens the RegAppTable for write and adds only the names not already present, so
            // repeated calls add nothing new. Failures are logged and not rethrown.
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    RegAppTable rat = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);
                    foreach (string name in regAppNames)
                    {
                        if (!rat.Has(name))
                        {
                            RegAppTableRecord ratr = new RegAppTableRecord();
                            ratr.Name = name;
                            rat.Add(ratr);
                            tr.AddNewlyCreatedDBObject(ratr, true);
                        }
                    }
                    tr.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.LogEx(e);
            }
        }
        /// <summary>
        /// Inserts one reference to the definition called Name at point in model space and returns
        /// its id through objid. When Name is empty, or the active drawing has no such definition,
        /// it returns without any change and objid keeps its incoming value. rotation is in
        /// radians, as BlockReference.Rotation expects.
        /// </summary>
        public void PlaceBlock(Point3d point, double rotation, ref ObjectId objid)
        {
            if (!string.IsNullOrEmpty(Name))
            {
                using (Active.Document.LockDocument())
                {

                    using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                    {
                        // The block table is only read; model space is opened for write so the new
                        // reference can be appended to it.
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
                                    // A layer name that the drawing lacks is skipped, and the
                                    // reference keeps its default layer.
                                    if (lt.Has(Level))
                                    {
                                        br.Layer = Level;
                                    }
                                }

                                // Set xdata
                                ResultBuffer rb = new ResultBuffer();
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

        #region "Constructors"
        /// <summary>
        /// The alignment name is fixed here; nothing else sets it.
        /// </summary>
        public Block(string alignmentname)
        {
            Alignmentname = alignmentname;
        }
        #endregion
        /// <summary>
        /// Resolves the library file as Data\Blocks\&lt;BlockLibrary&gt; two folders above the
        /// folder that holds the assembly defining PayItem. Example: with the assembly in A\B\bin
        /// the result is A\Data\Blocks\&lt;BlockLibrary&gt;. A blank BlockLibrary gives an empty
        /// string. A missing file only shows a message box, and the path is still returned.
        /// </summary>
        public static string GetCellLibraryPath(PayItem payItem)
        {
            if (string.IsNullOrWhiteSpace(payItem.attributes.BlockLibrary) || string.IsNullOrEmpty(payItem.attributes.BlockLibrary)) return string.Empty;
            var location = System.IO.Directory.GetParent(System.IO.Directory.GetParent(System.IO.Path.GetDirectoryName(payItem.GetType().Assembly.Location)).FullName).FullName;
            var path = System.IO.Path.Combine(location, "Data\\Blocks\\" + payItem.attributes.BlockLibrary);
            if (!System.IO.File.Exists(path)) MessageBox.Show(string.Format("GetCellLibraryPath() directory does not exist: ${0}", path));
            return path;
        }        
        //Creates a block from PayItem
        public static Block BuildPIBlock(PayItem payItem, string alignmentname)
        {
            // Copies the block name, description, Id and layer from the pay item's attributes, and
            // the library path from GetCellLibraryPath, so a blank BlockLibrary leaves
            // LibraryFilePath empty.
            return new Block(alignmentname) { payitem = payItem, Name = payItem.attributes.Block, LibraryFilePath = GetCellLibraryPath(payItem), Description = payItem.attributes.Description, Id = payItem.attributes.Id, Level = payItem.attributes.Layer, UnitOfMeasure = PayItemDBUtility.GetUnitOfMeasureFromAECMerge(payItem.attributes.Id) };
        }
        /// <summary>
        /// Placeholder with empty strings and no pay item; PlaceBlock ignores it because Name is
        /// empty.
        /// </summary>
        public static Block CreateEmptyBlock(string alignmentname)
        {
            return new Block(alignmentname) { Id = string.Empty, Name = string.Empty, Description = string.Empty, UnitOfMeasure = string.Empty };
        }
    }

    /// <summary>
    /// Shape of each entry in Attributes.adhoc; SetXData writes its Name, Type, Locked and Value.
    /// </summary>
    public class Adhoc
    {
        public string Name { get; set; }
        public string Type { get; set; }
        public string sType { get; set; }
        public string Locked { get; set; }
        public string Value { get; set; }
    }
}
