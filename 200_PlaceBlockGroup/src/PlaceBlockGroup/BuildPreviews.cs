/*
 * Renders a 100 by 100 pixel preview image of a named block from a drawing file. BuildPreview
 * checks the name and library path, then creates an in-memory drawing and copies the active
 * drawing's annotation scale into it. It clones the block definition from the library and inserts
 * one reference centred on the origin. It then draws model space on an off-screen device and
 * returns a frozen WPF BitmapImage. A missing input or a failure while creating the image yields
 * null. The three steps log their exceptions instead of throwing them, and all of them run with
 * the active document locked.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.GraphicsSystem;
using Autodesk.AutoCAD.Geometry;
using Common;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;

namespace PlaceBlockGroup
{
    public partial class BuildPreviews
    {
        private string BlockLibrary { get; set; }
        private string BlockName { get; set; }
        private int PreviewHeight { get; set; }
        private int PreviewWidth { get; set; }
        /// <summary>
        /// This property is static, so every instance shares it and the most recently constructed
        /// instance's value wins.
        /// </summary>
        private static string Field { get; set; }
        /// <summary>
        /// The preview size is fixed at 100 by 100 pixels and cannot be set through the
        /// constructor.
        /// </summary>
        public BuildPreviews(string blockLibrary, string blockName, string field)
        {
            BlockLibrary = blockLibrary;
            BlockName = blockName;
            Field = field;
            PreviewHeight = 100;
            PreviewWidth = 100;
        }

        public BitmapImage BuildPreview()
        {
            return _BuildPreview(BlockName, BlockLibrary, PreviewWidth, PreviewHeight);
        }

        private BitmapImage _BuildPreview(string blockName, string blockLibrary, int imageWidth, int imageHeight)
        {
            if (String.IsNullOrEmpty(blockName))
            {
                return null;
            }

            if (String.IsNullOrEmpty(blockLibrary))
            {
                return null;
            }

            if (!File.Exists(blockLibrary))
            {
                return null;
            }

            // Database(true, false) builds a default drawing with standard tables but no file,
            // which gives the cloned block a block table and model space to land in. The database
            // is disposed when the preview ends.
            using (Database db = new Database(true, false))
            {
                Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                // CreateImage takes a second lock on the same document while this one is held.
                using (doc.LockDocument())
                {
                    SetScale(db);

                    CloneLayers(db);

                    // CreateImage finds the reference by scanning model space for inserts, not by
                    // this id. If the clone fails, there is nothing to measure and the image comes
                    // back null.
                    ObjectId objectId = CloneBlock(new Point3d(0, 0, 0), blockName, blockLibrary, false, db);

                    return CreateImage(imageWidth, imageHeight, db, doc);
                }
            }
        }

        /// <summary>
        /// Any exception here is logged and swallowed, so the preview is still attempted with
        /// whatever scales the new database has.
        /// </summary>
        private void SetScale(Database db)
        {
            try
            {
                ObjectContextCollection contextCollection = db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES");

                //Add the active drawing's annotation scale to the preview drawing
                AnnotationScale contextToAdd = new AnnotationScale();
                contextToAdd.DrawingUnits = Active.Database.Cannoscale.DrawingUnits;
                contextToAdd.Name = Active.Database.Cannoscale.Name;
                contextToAdd.PaperUnits = Active.Database.Cannoscale.PaperUnits;
                contextCollection.AddContext(contextToAdd);

                //Collect every scale in the preview drawing that is not the active drawing's scale
                List<ObjectId> scaleContextObjs = new List<ObjectId>();
                foreach (ObjectContext context in contextCollection)
                {
                    if (context.Name != Active.Database.Cannoscale.Name)
                    {
                        scaleContextObjs.Add(new ObjectId(context.UniqueIdentifier));
                    }
                }

                //Erase the collected scales
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    foreach (ObjectId id in scaleContextObjs)
                    {
                        trans.GetObject(id, OpenMode.ForWrite).Erase();
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogError("Commons - SetScale: " + ex.Message);
            }
        }

        /// <summary>
        /// Combines the geometric extents of every block reference in current space and returns
        /// null when that box is inverted. Otherwise it renders current space on an off-screen
        /// device of the requested size. The view is zoomed to the extents plus a 0.1-unit margin,
        /// and the snapshot is converted to a BitmapImage. Exceptions are logged and give null.
        /// </summary>
        private BitmapImage CreateImage(int width, int height, Database db, Document doc)
        {
            try
            {
                using (doc.LockDocument())
                {
                    using (Transaction trans = db.TransactionManager.StartOpenCloseTransaction())
                    {
                        BlockTableRecord ms = (BlockTableRecord)trans.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                        Extents3d bounds = new Extents3d();

                        foreach (ObjectId objId in ms)
                        {
                            // Only INSERT entities count toward the framing; any other entity is
                            // drawn but does not move the zoom window.
                            if (objId.ObjectClass.DxfName == "INSERT")
                            {
                                BlockReference br = (BlockReference)trans.GetObject(objId, OpenMode.ForRead);

                                var isBounds = br.Bounds;

                                if (isBounds != null)
                                {
                                    bounds.AddExtents(br.GeometricExtents);
                                }
                            }
                        }

                        if (bounds.MaxPoint.X < bounds.MinPoint.X)
                        {
                            trans.Commit();
                            return null;
                        }

                        using (View view = new Autodesk.AutoCAD.GraphicsSystem.View())
                        {
                            KernelDescriptor Descriptor = new KernelDescriptor();
                            // Requests a graphics kernel that supports 3D drawing; the same kernel
                            // creates both the off-screen device and the model.
                            Descriptor.addRequirement(Autodesk.AutoCAD.UniqueString.Intern("3D Drawing"));
                            GraphicsKernel gr = Manager.AcquireGraphicsKernel(Descriptor);

                            using (Device device = doc.GraphicsManager.CreateAutoCADOffScreenDevice(gr))
                            {
                                // The device is sized before the view is added, so the snapshot
                                // rectangle below covers exactly the device area.
                                device.OnSize(new System.Drawing.Size(width, height));
                                device.DeviceRenderType = RendererType.Default;
                                device.Add(view);
                                device.Update();

                                using (Autodesk.AutoCAD.GraphicsSystem.Model model = doc.GraphicsManager.CreateAutoCADModel(gr))
                                {
                                    view.Add(ms, model);

                                    // Padding keeps edge geometry inside the frame. For example,
                                    // extents (0,0)-(2,1) give a view window of
                                    // (-0.1,-0.1)-(2.1,1.1).
                                    Point3d bottomLeft = new Point3d(bounds.MinPoint.X - 0.1, bounds.MinPoint.Y - 0.1, bounds.MinPoint.Z);
                                    Point3d upperRight = new Point3d(bounds.MaxPoint.X + 0.1, bounds.MaxPoint.Y + 0.1, bounds.MaxPoint.Z);

                                    view.ZoomExtents(bottomLeft, upperRight);

                                    Rectangle rectangle = new Rectangle(0, 0, width, height);

                                    Bitmap bitmap = view.GetSnapshot(rectangle);

                                    using (var memory = new MemoryStream())
                                    {
                                        // Writing the bitmap to BMP in memory and reading it back
                                        // gives WPF its own BitmapImage built from the GDI
                                        // snapshot.
                                        bitmap.Save(memory, ImageFormat.Bmp);

                                        memory.Position = 0;

                                        var bmi = new BitmapImage();

                                        bmi.BeginInit();
                                        bmi.StreamSource = memory;
                                        // With OnLoad, EndInit decodes the whole stream, so the
                                        // image stays valid after the MemoryStream is disposed.
                                        // Freeze makes it read-only, so other threads can use it.
                                        bmi.CacheOption = BitmapCacheOption.OnLoad;
                                        bmi.EndInit();
                                        bmi.Freeze();

                                        trans.Commit();
                                        return bmi;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogError("BuildPreviewDrawing - CreateImage: " + ex.Message);
            }
            return null;
        }

        #region CLONE FUNCTIONS
        /// <summary>
        /// Reads the library drawing into a side database and copies the named block definition
        /// into db. It appends one reference to db's model space, shifted so its geometric extents
        /// centre on the placement point and optionally turned 180 degrees about that centre. It
        /// returns the new reference's id, or ObjectId.Null after logging on any failure. A block
        /// name missing from the library is one such failure, because the BlockTable indexer
        /// throws.
        /// </summary>
        private static ObjectId CloneBlock(Point3d blockPlacementPoint, string blockName, string libraryPath, bool rotate, Database db)
        {
            try
            {
                using (Database tempDb = new Database(false, true))
                {
                    // The library is opened for shared reading, and code page conversion is
                    // allowed.
                    tempDb.ReadDwgFile(libraryPath, FileOpenMode.OpenForReadAndReadShare, true, null);
                    using (Transaction tr = tempDb.TransactionManager.StartOpenCloseTransaction())
                    {
                        using (BlockTable bt_ex = (BlockTable)tr.GetObject(tempDb.BlockTableId, OpenMode.ForRead))
                        {
                            using (BlockTableRecord cell =
                                (BlockTableRecord)tr.GetObject(bt_ex[blockName], OpenMode.ForRead))
                            {
                                ObjectIdCollection blockIdCol = new ObjectIdCollection();
                                blockIdCol.Add(cell.ObjectId);
                                // DuplicateRecordCloning.Ignore keeps any definition of the same
                                // name that db already has, instead of replacing it.
                                tempDb.WblockCloneObjects(blockIdCol, db.BlockTableId, new IdMapping(),
                                    DuplicateRecordCloning.Ignore, false);

                                using (BlockTable newbt_ex = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))
                                {
                                    using (BlockTableRecord newbtr_ex =
                                        (BlockTableRecord)tr.GetObject(newbt_ex[BlockTableRecord.ModelSpace], OpenMode.ForWrite))
                                    {
                                        using (BlockReference blockRef = new BlockReference(new Point3d(0, 0, 0), newbt_ex[blockName])
                                        )
                                        {
                                            // An annotative reference gets the active drawing's
                                            // current scale, so it has a scale to display at in
                                            // the preview.
                                            if (blockRef.Annotative == AnnotativeStates.True)
                                            {
                                                blockRef.AddContext(Active.Database.Cannoscale);
                                            }

                                            if (blockRef.Bounds != null)
                                            {
                                                // Centring example: with extents X 2..6 and Y 1..3
                                                // and a placement at the origin, the position
                                                // becomes (-4,-2,0). That moves the extents to X
                                                // -2..2 and Y -1..1, centred on the placement point.
                                                blockRef.Position = new Point3d(
                                                    blockPlacementPoint.X - (blockRef.GeometricExtents.MaxPoint.X + blockRef.GeometricExtents.MinPoint.X) / 2,
                                                    blockPlacementPoint.Y - (blockRef.GeometricExtents.MaxPoint.Y + blockRef.GeometricExtents.MinPoint.Y) / 2,
                                                    0);
                                            }

                                            if (rotate)
                                            {
                                                // The centre is recomputed from the already-moved
                                                // extents, so the half turn happens in place without
                                                // shifting the block.
                                                Point3d blockcenter = new Point3d(
                                                  (blockRef.GeometricExtents.MaxPoint.X + blockRef.GeometricExtents.MinPoint.X) / 2,
                                                  (blockRef.GeometricExtents.MaxPoint.Y + blockRef.GeometricExtents.MinPoint.Y) / 2,
                                                  0);
                                                // 180 * (π/180) is π radians, a half turn about the
                                                // Z axis.
                                                blockRef.TransformBy(Matrix3d.Rotation(180 * (Math.PI / 180), Vector3d.ZAxis, blockcenter));
                                            }

                                            newbtr_ex.AppendEntity(blockRef);
                                            tr.AddNewlyCreatedDBObject(blockRef, true);
                                            tr.Commit();
                                            return blockRef.Id;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogError("AddSignPanelToDatabase - CloneBlock: " + ex.Message);
            }
            return ObjectId.Null;
        }
        #endregion
    }
}
