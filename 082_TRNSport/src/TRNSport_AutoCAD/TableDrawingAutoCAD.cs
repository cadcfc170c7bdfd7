/*
 * Draws table cells into the active AutoCAD drawing as MText and Line entities in model space, and
 * creates a paper-space sheet for each table. CADProperties turns the setting strings into AutoCAD
 * colors, line weights and symbol table ids; the TableDrawingAutoCAD constructor resolves these
 * once, and DrawText and DrawLine apply only the ones that resolved. Every drawn entity and every
 * new layout gets an Xrecord under the key "SheetName" that holds the sheet title. RemoveSheet and
 * GetTableStart find earlier output by that tag. DrawSheet clones a template layout, centres its
 * viewport on the table, saves the drawing and can register the layout in a sheet set subset.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Linq;
using System.Windows.Forms;
using ACSMCOMPONENTS24Lib;
using TRNSport_AutoCAD.AutoCAD_TableDrawing;

namespace TRNSport_AutoCAD
{
    /// <summary>
    /// Helpers that read the active document's symbol tables. A failed lookup reports itself
    /// through an out flag or a null result; it does not throw.
    /// </summary>
    internal static class CADProperties
    {
        /// <summary>
        /// Returns the id of the named text style. If the name is not in the table, the indexer
        /// throws, the exception is swallowed, and the table's own id comes back with valid set to
        /// false. Callers must test the flag before using the id.
        /// </summary>
        public static ObjectId GetTextStyle(string text_style, out bool valid, Database db)
        {
            valid = true;
            // A blank name is marked invalid even if the lookup below returns an id.
            if (text_style.Trim() == "")
                valid = false;
            TextStyleTable ts_tab = (TextStyleTable)GetObject(db.TextStyleTableId);
            try{ return ts_tab[text_style]; }catch { }
            valid = false;
            return ts_tab.ObjectId;
        }
        /// <summary>
        /// The match is against the enum member names and is case-sensitive, so the setting must be
        /// spelled exactly like a LineWeight name. A blank or unmatched string falls back to
        /// ByLineWeightDefault instead of failing.
        /// </summary>
        public static LineWeight GetLineWeight(string line_weight)
        {
            if (line_weight.Trim() == "")
                return LineWeight.ByLineWeightDefault;
            foreach (LineWeight l in Enum.GetValues(typeof(LineWeight)))
            {
                if (l.ToString() == line_weight)
                {
                    return l;
                }
            }
            return LineWeight.ByLineWeightDefault;
        }
        /// <summary>
        /// Accepted forms, tested in this order: blank gives null; "r,g,b" gives a true color;
        /// "bylayer" or "byblock" in any case; a plain number gives a color index; "name,book"
        /// gives a color book entry; anything else is tried as a .NET color name. A null result
        /// makes the constructor clear the matching found flag, so entities keep the database
        /// default color.
        /// </summary>
        public static Color GetColor(string color)
        {
            Color ret_color;
            if (color.Trim() == "")
                ret_color = null;
            else if(color.Contains(",") &&  color.Split(',').Length == 3)
            {
                // For example, "255,128,0" gives RGB(255,128,0). The parts go through Int32.Parse,
                // which also allows surrounding spaces. This branch has no catch, so a non-numeric
                // part throws a FormatException out of the method. The cast to byte keeps only the
                // low 8 bits, so 300 becomes 44.
                string[] arr_rgb = color.Split(',');
                int r = Int32.Parse(arr_rgb[0]);
                int g = Int32.Parse(arr_rgb[1]);
                int b = Int32.Parse(arr_rgb[2]);
                ret_color = Color.FromRgb((byte)r, (byte)g, (byte)b);
            }
            else if(color.ToLower().Trim() == "bylayer")
            {
                // Index 256 is the AutoCAD index reserved for ByLayer.
                ret_color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
            }
            else if (color.ToLower().Trim() == "byblock")
            {
                // Index 0 is the AutoCAD index reserved for ByBlock.
                ret_color = Color.FromColorIndex(ColorMethod.ByBlock, 0);
            }
            else
            {
                try
                {
                    // For example, "1" becomes color index 1. Text that is not a whole number
                    // within short range, such as "1.5" or "red", throws here and is handled by
                    // the fallbacks in the catch.
                    short c = Int16.Parse(color.Trim());
                    ret_color = Color.FromColorIndex(ColorMethod.None, c);
                }
                catch {
                    if (color.Contains(","))
                    {
                        string[] arr_rgb = color.Split(',');
                        // A two-part value such as "name,book" is read as a color name followed by
                        // its color book name. Three-part values never reach this point, because
                        // the RGB branch above handles them.
                        if (arr_rgb.Length == 2)
                        {
                            string colorName = arr_rgb[0];
                            string colorBook = arr_rgb[1];
                            ret_color = Color.FromNames(colorName, colorBook);
                        }
                        else
                        {
                            try
                            {
                                //if all else fails see if it is a recognized .net color.
                                System.Drawing.Color c = System.Drawing.Color.FromName(color);
                                ret_color = Color.FromColor(c);
                            }
                            catch
                            {
                                ret_color = null;
                            }
                        }
                    }
                    else
                    {
                        try
                        {
                            //if all else fails see if it is a recognized .net color.
                            System.Drawing.Color c = System.Drawing.Color.FromName(color);
                            ret_color = Color.FromColor(c);
                        }
                        catch
                        {
                            ret_color = null;
                        }
                    }
                }
            }
            return ret_color;
             
        }
        /// <summary>
        /// Works like GetTextStyle, but for the linetype table. found is false for a blank or
        /// unknown name, and the id returned is then the table's own id.
        /// </summary>
        public static ObjectId GetLineType(string line_type, out bool found, Database db)
        {
            found = true;
            if (line_type.Trim() == "")
                found = false;
            LinetypeTable lt_tab = (LinetypeTable)GetObject(db.LinetypeTableId);
            try{ return lt_tab[line_type]; }catch { }
            found = false;
            return lt_tab.ObjectId;
        }
        /// <summary>
        /// Works like GetTextStyle, but for the layer table. valid is false for a blank or unknown
        /// name.
        /// </summary>
        public static ObjectId GetLayer(string layer, out bool valid, Database db)
        {
            valid = true;
            if (layer.Trim() == "")
                valid = false;
            LayerTable l_tab = (LayerTable)GetObject(db.LayerTableId);
            try{ return l_tab[layer]; }catch { }
            valid = false;
            return l_tab.ObjectId;
        }
        /// <summary>
        /// Always reads from the document that is active at the moment of the call, not from a
        /// stored reference.
        /// </summary>
        public static Database GetDB()
        {
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = acDoc.Editor;
            return acDoc.Database;            
        }

        /// <summary>
        /// Opens the object for read in a short transaction, commits it, and returns the object.
        /// The constructor calls the lookups from inside its own outer transaction.
        /// </summary>
        private static DBObject GetObject(ObjectId object_id)
        {
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = acDoc.Editor;
            Database acCurDb = acDoc.Database;
            using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
            {
                DBObject db = acTrans.GetObject(object_id, OpenMode.ForRead);
                acTrans.Commit();
                return db;
            }
        }
    }
    /// <summary>
    /// Draws through the TRNSport.TableDrawing base class. The base calls the overrides below with
    /// the top-left corner of each cell; y decreases downward through the table.
    /// </summary>
    internal class TableDrawingAutoCAD : TRNSport.TableDrawing
    {
        /// <summary>
        /// Each *_found flag is set false when its setting was blank or could not be resolved. The
        /// drawing methods then leave that property at the entity's database default.
        /// </summary>
        ObjectId text_layer;
        bool text_layer_found = true;
        Color text_color;
        bool text_color_found = true;
        ObjectId text_style;
        bool text_style_found = true;

        /// <summary>
        /// This value has no flag: GetLineWeight always returns a usable value, so it is applied to
        /// every line.
        /// </summary>
        LineWeight line_weight;
        Color line_color;
        bool line_color_found = true;
        ObjectId line_type;
        bool line_type_found = true;
        ObjectId line_layer;
        bool line_layer_found = true;

        public TableDrawingAutoCAD(TRNSport.AutoCADSettings settings)
            : base(settings)
        {
            Database acCurDb = CADProperties.GetDB();
            // Colors are parsed from strings only, so they are resolved outside the transaction.
            text_color = CADProperties.GetColor(settings.text_color);
            if(text_color == null)
                text_color_found = false;
            line_color = CADProperties.GetColor(settings.line_color);
            if(line_color == null)
                line_color_found = false;
            // The four symbol table lookups run inside one outer transaction. Each lookup's own
            // transaction is nested inside it.
            using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
            {
                text_style = CADProperties.GetTextStyle(settings.text_style, out text_style_found, acCurDb);
                text_layer = CADProperties.GetLayer(settings.text_layer, out text_layer_found, acCurDb);
                line_layer = CADProperties.GetLayer(settings.line_layer, out line_layer_found, acCurDb);
                line_type = CADProperties.GetLineType(settings.line_type, out line_type_found, acCurDb);
                acTrans.Commit();
            }
            line_weight = CADProperties.GetLineWeight(settings.line_weight);
        }

        /// <summary>
        /// Builds the MText first and measures its extents with the chosen style already set, so
        /// the offsets below use the real rendered size of the text. Finally it appends the text to
        /// model space with the sheet tag.
        /// </summary>
        protected override void DrawText(TRNSport.Cell cell, TRNSport.TextAlignment align, double x_pos, double y_pos) 
        {
            MText m_text = new MText();
            m_text.SetDatabaseDefaults();
            if (text_style_found)
                m_text.TextStyleId = text_style;
            if (text_layer_found)
                m_text.LayerId = text_layer;
            if (text_color_found)
                m_text.Color = text_color;
            m_text.Contents = cell.value;
            // Extents are taken as absolute differences, so width and height are always positive.
            double height = Math.Abs(m_text.GeometricExtents.MaxPoint.Y - m_text.GeometricExtents.MinPoint.Y);
            double text_middle = height / 2;
            double border_middle = cell.Height / 2;
            double width = Math.Abs(m_text.GeometricExtents.MaxPoint.X - m_text.GeometricExtents.MinPoint.X);
            double widthText = width / 2;
            double widthBorder = cell.Width / 2;
            double x_start = x_pos;
            double y_start = y_pos;
            // Horizontal placement inside the cell, with a cell width of 10, a buffer of 1, a text
            // width of 4 and x_pos = 0: Middle starts at 0 + (5 - 2) = 3; Left starts at 0.5;
            // Right and RightBottom start at 9.5 - 4 = 5.5. The default case keeps x_pos.
            switch (cell.align)
            {
                case TRNSport.TextAlignment.Middle:
                    x_start = x_pos + (widthBorder - widthText);
                    y_start = (y_pos - border_middle) + text_middle;
                    break;
                case TRNSport.TextAlignment.Left:
                    x_start = x_pos + cell.Horizontal_Buffer / 2;
                    y_start = (y_pos - border_middle) + text_middle;
                    break;
                case TRNSport.TextAlignment.Right:
                    x_start = x_pos + (cell.Width - cell.Horizontal_Buffer / 2) - width;
                    y_start = (y_pos - border_middle) + text_middle;
                    break;
                case TRNSport.TextAlignment.RightBottom:
                    x_start = x_pos + (cell.Width - cell.Horizontal_Buffer / 2) - width;
                    y_start = (y_pos - (border_middle * 2)) + height;
                    break;
                default:
                    y_start = (y_pos - border_middle) + text_middle;
                    break;
            }
            y_start = (y_pos - border_middle) + text_middle;
            // Vertically, y_pos is the cell's top edge. With a cell height of 6 and a text height
            // of 2, the text goes at y_pos - 3 + 1 = y_pos - 2.
            m_text.Location = new Point3d(x_start, y_start, 0);

            AppendEntity(m_text);
        }
        protected override void DrawText(TRNSport.Cell cell, double x_pos, double y_pos) { }
        /// <summary>
        /// Opens the object for read in a transaction of its own and returns it when the
        /// transaction ends.
        /// </summary>
        private DBObject GetObject(ObjectId object_id)
        {
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = acDoc.Editor;
            Database acCurDb = acDoc.Database;
            using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
            {
                DBObject db = acTrans.GetObject(object_id, OpenMode.ForRead);
                return db;
            }
        }
        /// <summary>
        /// Points the layout's viewport at the table's model-space rectangle. x and y are the
        /// table's top-left corner, which gives the centre (x + width/2, y - height/2). For
        /// example, (0,100) with a size of 40 by 30 gives a centre of (20,85).
        /// </summary>
        private void SetViewport(Layout l, double x, double y, double width, double height)
        {
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = acDoc.Editor;
            Database acCurDb = acDoc.Database;
            using (Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
            {
                
                Layout layout = (Layout)acTrans.GetObject(l.ObjectId, OpenMode.ForRead);
                // Index 0 of GetViewports is the layout's own paper-space viewport, so index 1 is
                // its first floating viewport. The template layout must contain one, or the
                // indexer throws.
                Viewport viewport = acTrans.GetObject(layout.GetViewports()[1], OpenMode.ForWrite) as Viewport;
                viewport.On = true;
                viewport.ViewTarget = new Point3d(0, 0, 0);
                viewport.ViewCenter = new Point2d(x + width / 2, y - height / 2);
                acTrans.Commit();
            }
        }
        /// <summary>
        /// Tags the layout with the current SheetTitle under "SheetName". RemoveSheet later
        /// compares this text to decide whether to delete the layout.
        /// </summary>
        private void AddLayoutXRecord(Layout l)
        {
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database acCurDb = acDoc.Database;
            using (Transaction tr = acCurDb.TransactionManager.StartTransaction())
            {
                Layout layout = (Layout)tr.GetObject(l.ObjectId,OpenMode.ForWrite);
                ObjectId xdictId = layout.ExtensionDictionary;
                if (xdictId.IsNull)
                {
                    // The extension dictionary is created only when missing, so an earlier tag on
                    // the same layout is kept and SetAt below replaces it.
                    layout.CreateExtensionDictionary();
                    xdictId = layout.ExtensionDictionary;
                }

                DBDictionary xdict = (DBDictionary)tr.GetObject(xdictId,
                                                                OpenMode.ForWrite);

   
                Xrecord rec = new Xrecord();
                ResultBuffer data =
                    new ResultBuffer(new TypedValue((int)DxfCode.Text,
                                  SheetSettings.SheetTitle));
                rec.Data = data;

                xdict.SetAt("SheetName", rec);
                tr.AddNewlyCreatedDBObject(rec, true);

                tr.Commit();
            }
        }
        /// <summary>
        /// The sheet name is prefix + number + suffix + " " + title; for example "C-", "12", "" and
        /// "Summary" give "C-12 Summary". The steps run in order: clone the template layout, make
        /// it current, set the viewport, tag the layout, then save. Only after that is the sheet
        /// optionally added to the sheet set.
        /// </summary>
        internal override void DrawSheet(double x, double y)
        {
            double width = TableSettings.table_width;
            double height = TableSettings.table_height;
            string template = ((TRNSport.AutoCADSettings)TableSettings).template_name;
            SSMWrapper w = ((TRNSport.AutoCADSettings)TableSettings).ssm_wrapper; 
            string sheetname = SheetSettings.SheetNumberPrefix + SheetSettings.NewSheetNumber + SheetSettings.Suffix;
            sheetname = sheetname + " " + SheetSettings.SheetTitle;
            // Using the current layout count as the tab order puts the new layout after all
            // existing tabs.
            int tab_order = LayoutManager.Current.LayoutCount;
            // If the clone fails, for example because the template name is unknown or the sheet
            // name already exists, the method returns at once. In that case no viewport, tag,
            // save, sheet set entry or regen happens.
            try{ LayoutManager.Current.CloneLayout(template, sheetname, tab_order); }catch{ return; }
            LayoutManager.Current.CurrentLayout = sheetname;
            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = acDoc.Editor;
            Database acCurDb = acDoc.Database;
            ObjectId layout_id = LayoutManager.Current.GetLayoutId(sheetname);
            Layout l = GetObject(layout_id) as Layout;
            SetViewport(l, x, y, width, height);
            AddLayoutXRecord(l);
            var acad = DocumentExtension.GetAcadDocument(acDoc);
            // The drawing is saved by calling "Save" late-bound on the COM document object, so the
            // sheet set reference below points to a file that already contains the new layout.
            acad.GetType().InvokeMember("Save",System.Reflection.BindingFlags.InvokeMethod, null, acad, null);
            // Without the label option the method ends here, so the regen at the end runs only on
            // the sheet set path.
            if (!SheetSettings.LabelSheetChecked)
                return;
                
            AcSmSubset curSubset = null;
            AcSmSheet newSheet = null;
            AcSmAcDbLayoutReference layRef = null;
            
            // Lock SheetSetManager's database
            try
            {
                // The sheet set database must be locked before it is changed. Every path below
                // ends with an unlock: it commits on success and discards the changes on any
                // exception.
                w.db.LockDb(acCurDb);
                
                // Get subset
                curSubset = ((TRNSport.AutoCADSettings)TableSettings).SelectedSubset;    
                     
                // Get the new sheet and its ref obj
                layRef = new AcSmAcDbLayoutReference();   
                               
                layRef.InitNew(curSubset);
                // The layout reference names the current drawing file and the new layout.
                // ImportSheet uses it to create the sheet set entry.
                layRef.SetFileName(acDoc.Name);
                layRef.SetName(sheetname);
                newSheet = curSubset.ImportSheet(layRef);
                                
                // Set sheet Title and Sheet Number of this new Sheet
                
                newSheet.SetTitle(SheetSettings.SheetTitle);
                // The sheet number is the prefix plus the number, without the suffix that forms
                // part of the layout name.
                newSheet.SetNumber(SheetSettings.SheetNumberPrefix + SheetSettings.NewSheetNumber);

                curSubset.InsertComponent(newSheet,null);                                                                        
                
                w.db.UnlockDb(acCurDb, true);
                
            }
            catch
            {
                // If unlocking also fails, that is ignored, so a sheet set error never leaves this
                // method as an exception.
                try { w.db.UnlockDb(acCurDb, false); } catch { }
            }
            ed.Regen();   

          

        }
        /// <summary>
        /// y_pos is the cell's top edge, and the cell spans down to y_pos - Height. Each side is
        /// drawn only when its flag is set, so sides can be switched off one at a time, for example
        /// to merge cells visually.
        /// </summary>
        protected override void DrawLines(TRNSport.Cell cell, double x_pos, double y_pos)
        {
            double width_border = cell.Width;
            double height_border = cell.Height;

            if(cell.DrawLines.Top)
                DrawLine(x_pos, y_pos, x_pos + width_border, y_pos);
            if (cell.DrawLines.Left)
                DrawLine(x_pos, y_pos, x_pos, (y_pos - height_border));
            if (cell.DrawLines.Bottom)
                DrawLine(x_pos, y_pos - height_border, x_pos + width_border, (y_pos - height_border));
            if (cell.DrawLines.Right)
                DrawLine(x_pos + width_border, y_pos, x_pos + width_border, (y_pos - height_border));
        }
        /// <summary>
        /// Each line is created with database defaults, and then only the settings that resolved
        /// are applied. Each line goes to model space with the sheet tag, like the text.
        /// </summary>
        private void DrawLine(double start_x, double start_y, double end_x, double end_y)
        {
            Line m_line = new Line();
            m_line.SetDatabaseDefaults();
            if (line_color_found)
                m_line.Color = line_color;
            if (line_layer_found)
                m_line.LayerId = line_layer;
            if (line_type_found)
                m_line.LinetypeId = line_type;
            m_line.LineWeight = line_weight;
            m_line.StartPoint = new Point3d(start_x, start_y, 0);
            m_line.EndPoint = new Point3d(end_x, end_y, 0);
            AppendEntity(m_line);

        }

        /// <summary>
        /// Measures the text with the database's default text style, not the configured text_style.
        /// The base class uses this to size cells.
        /// </summary>
        internal override double GetCADHeight(string value)
        {
            MText m_text = new MText();
            m_text.SetDatabaseDefaults();
            m_text.Contents = value;
            double height = m_text.GeometricExtents.MaxPoint.Y - m_text.GeometricExtents.MinPoint.Y;
            return height;

        }
        /// <summary>
        /// Also measured with the default style; the width is the difference of the X extents.
        /// </summary>
        internal override double GetCADWidth(string value)
        {
            MText m_text = new MText();
            m_text.SetDatabaseDefaults();
            m_text.Contents = value;
            double width = m_text.GeometricExtents.MaxPoint.X - m_text.GeometricExtents.MinPoint.X;
            return width;

        }

        /// <summary>
        /// Adds the entity to model space in its own committed transaction. It also tags the entity
        /// with the current SheetTitle under "SheetName", which is how RemoveSheet and
        /// GetTableStart tell table output apart from other drawing content.
        /// </summary>
        private void AppendEntity(Entity entity)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            using (Transaction transaction = db.TransactionManager.StartTransaction())
            {
                BlockTable block_table = (BlockTable)transaction.GetObject(db.BlockTableId, OpenMode.ForRead);
                BlockTableRecord block_table_record = (BlockTableRecord)transaction.GetObject(block_table[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                block_table_record.AppendEntity(entity);
                transaction.AddNewlyCreatedDBObject(entity, true);

                ObjectId xdictId = entity.ExtensionDictionary;
                if (xdictId.IsNull)
                {
                    entity.CreateExtensionDictionary();
                    xdictId = entity.ExtensionDictionary;
                }

                DBDictionary xdict = (DBDictionary)transaction.GetObject(xdictId,
                                                                OpenMode.ForWrite);


                Xrecord rec = new Xrecord();

                ResultBuffer data = new ResultBuffer(new TypedValue((int)DxfCode.Text,SheetSettings.SheetTitle));
                rec.Data = data;

                xdict.SetAt("SheetName", rec);
                transaction.AddNewlyCreatedDBObject(rec, true);

                transaction.Commit();
            }
        }
        /// <summary>
        /// Deletes every output element whose "SheetName" tag exactly and case-sensitively equals
        /// assemblyName. Layouts are handled first, then Line and MText entities in model space.
        /// Items without an extension dictionary or without the key are skipped.
        /// </summary>
        protected override void RemoveSheet(string assemblyName)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            using (Transaction transaction = db.TransactionManager.StartTransaction())
            {
                DBDictionary lays = (DBDictionary)transaction.GetObject(db.LayoutDictionaryId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                // Step through the Layout dictionary
                foreach (DBDictionaryEntry item in lays)
                {
                    ObjectId layoutId =Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.GetLayoutId(item.Key);
                    Layout layout = (Layout)transaction.GetObject(layoutId, OpenMode.ForRead);
                    ObjectId xdictId = layout.ExtensionDictionary;
                    if(xdictId.IsNull || !xdictId.IsValid)
                        continue;
                    DBDictionary xdict = (DBDictionary)transaction.GetObject(xdictId,OpenMode.ForRead,true);
                    if (!xdict.Contains("SheetName"))
                        continue;
                    Xrecord xRec = (Xrecord)transaction.GetObject(xdict.GetAt("SheetName"), OpenMode.ForRead, true);
                    TypedValue[] vals = xRec.Data.AsArray();
                    // The first typed value of the Xrecord is read as a string, which matches the
                    // single Text value written by AddLayoutXRecord and AppendEntity.
                    string value = (string)vals[0].Value;
                    if(value != assemblyName)
                        continue;
                    LayoutManager.Current.DeleteLayout(item.Key);

                }

                BlockTable block_table = (BlockTable)transaction.GetObject(db.BlockTableId, OpenMode.ForRead);
                BlockTableRecord block_table_record = (BlockTableRecord)transaction.GetObject(block_table[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                foreach (ObjectId oid in block_table_record)
                {
                    // Testing ObjectClass on the id skips other entity types without opening them.
                    if (oid.ObjectClass != RXObject.GetClass(typeof(Line)) && oid.ObjectClass != RXObject.GetClass(typeof(MText)))
                        continue;
                    Entity ent = (Entity)transaction.GetObject(oid, OpenMode.ForRead);
                    ObjectId xdictId = ent.ExtensionDictionary;
                    if (xdictId.IsNull || !xdictId.IsValid)
                        continue;
                    DBDictionary xdict = (DBDictionary)transaction.GetObject(xdictId, OpenMode.ForRead, true);
                    if (!xdict.Contains("SheetName"))
                        continue;
                    Xrecord xRec = (Xrecord)transaction.GetObject(xdict.GetAt("SheetName"), OpenMode.ForRead, true);
                    TypedValue[] vals = xRec.Data.AsArray();
                    string value = (string)vals[0].Value;
                    if (value != assemblyName)
                        continue;
                    // The entity was opened for read, so it must be upgraded to write before
                    // Erase.
                    ent.UpgradeOpen();
                    ent.Erase();
                    
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Finds the lowest bottom Y of any tagged Line or MText in model space, whatever sheet
        /// title it carries, so new output can start below earlier tables. For example, bottoms at
        /// -40 and -85 give -85. If no tagged entity exists, tableStart is left unchanged.
        /// </summary>
        protected override void GetTableStart(ref double tableStart)
        {
            double min = double.MaxValue;
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            using (Transaction transaction = db.TransactionManager.StartTransaction())
            {
                BlockTable blockTable = (BlockTable)transaction.GetObject(db.BlockTableId, OpenMode.ForRead);
                BlockTableRecord blockTableRecord = (BlockTableRecord)transaction.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForRead);
                foreach (ObjectId oid in blockTableRecord)
                {
                    if (oid.ObjectClass != RXObject.GetClass(typeof(Line)) && oid.ObjectClass != RXObject.GetClass(typeof(MText)))
                        continue;
                    Entity ent = (Entity)transaction.GetObject(oid, OpenMode.ForRead);
                    ObjectId xdictId = ent.ExtensionDictionary;
                    if (xdictId.IsNull || !xdictId.IsValid)
                        continue;
                    DBDictionary xdict = (DBDictionary)transaction.GetObject(xdictId, OpenMode.ForRead, true);
                    if (!xdict.Contains("SheetName"))
                        continue;
                    if (min >= ent.GeometricExtents.MinPoint.Y)
                        min = ent.GeometricExtents.MinPoint.Y;
                }
            }
            // If min is still double.MaxValue, no tagged entity was found, and this check keeps
            // the caller's value.
            if (min == double.MaxValue)
                return;
            tableStart = min;
        }
    }
}
