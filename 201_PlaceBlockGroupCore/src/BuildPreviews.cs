/*
 * Renders a block from a library drawing into a 100 by 100 WPF bitmap for use as a preview.
 * BuildPreview checks its inputs, creates an in-memory drawing and, with the active document
 * locked, gives it the active drawing's current annotation scale and layers. It then clones the
 * block definition from the library file, inserts one reference centred on the origin, and draws
 * model space on an off-screen graphics device. Each step catches and logs its own exceptions. A
 * missing name or library file, a failed render or an empty result makes BuildPreview return null.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.GraphicsSystem;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;
using ACAD = Autodesk.AutoCAD;
using DBO = Autodesk.AutoCAD.DatabaseServices;
using GEO = Autodesk.AutoCAD.Geometry;
using GS = Autodesk.AutoCAD.GraphicsSystem;
using APP = Autodesk.AutoCAD.ApplicationServices;
using Common;

namespace PlaceBlockGroupCore
{

    public class BuildPreviews
    {
        #region Private Properties

        private string BlockLibrary { get; set; }
        private string BlockName { get; set; }
        private int PreviewHeight { get; set; }
        private int PreviewWidth { get; set; }

        private static string Field { get; set; }

		#endregion Private Properties

		#region Public Constructors

		/// <summary>
		/// The preview size is fixed here at 100 by 100 pixels, and no member changes it
		/// afterwards.
		/// </summary>
		public BuildPreviews(string blockLibrary, string blockName, string field)
        {
            BlockLibrary = blockLibrary;
            BlockName = blockName;
            Field = field;
            PreviewHeight = 100;
            PreviewWidth = 100;
        }//Constructor

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// The argument order differs from the constructor's: name, library, width, height.
        /// </summary>
        public BitmapImage BuildPreview()
        {
            return _BuildPreview(BlockName, BlockLibrary, PreviewWidth, PreviewHeight);
        }//MethodEnd BuildPreview

        #endregion Public Methods

        #region Private Methods

        private BitmapImage _BuildPreview(string blockName, string blockLibrary, int imageWidth, int imageHeight)
        {
            // A missing name, a missing library path or a library file that does not exist gives
            // null before any database is created.
            if (string.IsNullOrEmpty(blockName)) return null;
            if (string.IsNullOrEmpty(blockLibrary)) return null;
            if (!File.Exists(blockLibrary)) return null;


            using (var db = new Database(true, false)) //this Database will be used to create the preview. Param 1: indicates the Database construction should create the standard Named Object Dictionary 
            {
                var doc = Application.DocumentManager.MdiActiveDocument; //new database does not have a document associated with it. Use the active Document.
                // The lock covers all three steps, because they read the active drawing's database
                // while copying the scale and layers.
                using (doc.LockDocument())
                {

                    // Scale and layers are set up before the block is cloned, so when the cloned
                    // definition brings same-named records, those already present are kept because
                    // cloning uses DuplicateRecordCloning.Ignore.
                    SetScale(db);

                    CloneLayers(db);

                    var preview_bt_id = CloneBlock(new GEO.Point3d(0.0, 0.0, 0.0), blockName, blockLibrary, false, db); //clone the block, insert into the database = img_db
                    BitmapImage image = CreateImage(imageWidth, imageHeight, db, doc); //now create the image from the img_db
                    return image;
                }
            }
        }//MethodEnd

        /// <summary>
        /// Builds a new annotation scale with the name and units of the active drawing's current
        /// scale and adds it to the preview drawing's scale list. It then erases each listed scale
        /// whose name differs from that one. CloneBlock later adds the same current scale as a
        /// context to annotative references. Errors are only logged, and the preview continues.
        /// </summary>
        private void SetScale(DBO.Database db)
        {
            try
            {
                ObjectContextManager ocm = db.ObjectContextManager;
                ObjectContextCollection occ = ocm.GetContextCollection("ACDB_ANNOTATIONSCALES");

                AnnotationScale new_cntx = new AnnotationScale();
                new_cntx.DrawingUnits = Active.Database.Cannoscale.DrawingUnits;
                new_cntx.Name = Active.Database.Cannoscale.Name;
                new_cntx.PaperUnits = Active.Database.Cannoscale.PaperUnits;

                occ.AddContext(new_cntx);

                // The ids are gathered into a list first, so erasing happens after the enumeration
                // of the context collection has finished.
                List<ObjectId> cntx_ids = new List<ObjectId>();
                foreach (ObjectContext cntx in occ)
                    if (cntx.Name != Active.Database.Cannoscale.Name)
                        cntx_ids.Add(new ObjectId(cntx.UniqueIdentifier));

                using (Transaction tx = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    foreach (ObjectId id in cntx_ids)
                    {
                        DBObject scaleContext = tx.GetObject(id, OpenMode.ForWrite);
                        scaleContext.Erase();
                    }
                    tx.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogError("Commons - SetScale: " + ex.Message);
            }
        }//MethodEnd

        /// <summary>
        /// Copies every layer record of the active drawing into the preview drawing's layer table.
        /// With DuplicateRecordCloning.Ignore, a layer already there, such as layer 0 created with
        /// the new drawing, is left unchanged.
        /// </summary>
        private void CloneLayers(DBO.Database db)
        {
            try
            {
                using (Transaction tx = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    ObjectIdCollection ids_to_copy = new ObjectIdCollection();

                    LayerTable lt = tx.GetObject(Active.Database.LayerTableId, OpenMode.ForRead) as LayerTable;
                    foreach (ObjectId id in lt) {
                        ids_to_copy.Add(id);
                    }

                    if (ids_to_copy.Count == 0) return;
                    Active.Database.WblockCloneObjects(ids_to_copy, db.LayerTableId, new IdMapping(),
                           DuplicateRecordCloning.Ignore, false);

                    tx.Commit();
                }

            }
            catch (System.Exception ex)
            {
                LogUtility.LogError("BuildPreviewDrawing - CloneLayers: " + ex.Message);
            }
        }//MethodEnd

        /// <summary>
        /// Collects the extents of the block references in the preview drawing's current space and
        /// pads them by 0.1 units on X and Y. It zooms an off-screen view to that box and takes a
        /// snapshot of width by height pixels, which it returns as a frozen BitmapImage. Any
        /// exception is logged and gives null.
        /// </summary>
        private BitmapImage CreateImage(int width, int height, DBO.Database db, APP.Document doc)
        {
            try
            {
                using (doc.LockDocument())//: work with doc
                {
                    using (Transaction tx = db.TransactionManager.StartOpenCloseTransaction())
                    {
                        //Create a View to Render: create Device: generate and image from the Device
                        BlockTableRecord btr = (BlockTableRecord)tx.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                        DBO.Extents3d outer_extents = new DBO.Extents3d();
                        foreach (ObjectId id in btr)
                        {
                            // Only block references count toward the extents; other entity types
                            // are skipped, and a reference without bounds is left out.
                            if (id.ObjectClass.DxfName != "INSERT") continue;
                            BlockReference br = (BlockReference)tx.GetObject(id, OpenMode.ForRead);
                            if (br.Bounds != null)
                                outer_extents.AddExtents(br.GeometricExtents);
                        }

                        // A maximum X below the minimum is treated as having no usable extents, so
                        // null is returned and no device is created.
                        if (outer_extents.MaxPoint.X < outer_extents.MinPoint.X)
                        {
                            tx.Commit();
                            return null;
                        }

                        using (View cur_view = new View()) //create the view
                        {
                            KernelDescriptor kd = new KernelDescriptor();
                            // The kernel is requested with a 3D drawing requirement, and both the
                            // off-screen device and the model are created from it.
                            kd.addRequirement(ACAD.UniqueString.Intern("3D Drawing"));
                            GraphicsKernel gk = Manager.AcquireGraphicsKernel(kd);

                            using (ACAD.GraphicsSystem.Device device = doc.GraphicsManager.CreateAutoCADOffScreenDevice(gk))
                            {
                                // The device is sized to match the snapshot rectangle below, so
                                // the whole rendered area is captured.
                                device.OnSize(new System.Drawing.Size(width, height));
                                device.DeviceRenderType = RendererType.Default; // K2D, Merced, Direct3D, Default
                                device.Add(cur_view);
                                device.Update();

                                System.Drawing.Bitmap bmp;

                                using (ACAD.GraphicsSystem.Model new_model = doc.GraphicsManager.CreateAutoCADModel(gk))
                                {
                                    cur_view.Add(btr, new_model);
                                    // For example, extents (0,0)-(10,5) become
                                    // (-0.1,-0.1)-(10.1,5.1), a small margin around the geometry;
                                    // Z is not padded.
                                    GEO.Point3d min_pt = new GEO.Point3d(outer_extents.MinPoint.X - 0.1, outer_extents.MinPoint.Y - 0.1, outer_extents.MinPoint.Z);
                                    GEO.Point3d max_pt = new GEO.Point3d(outer_extents.MaxPoint.X + 0.1, outer_extents.MaxPoint.Y + 0.1, outer_extents.MaxPoint.Z);
                                    cur_view.ZoomExtents(min_pt, max_pt);
                                    System.Drawing.Rectangle rect = new System.Drawing.Rectangle(0, 0, width, height);
                                    bmp = cur_view.GetSnapshot(rect);
                                    using (MemoryStream ms = new MemoryStream())
                                    {
                                        // The snapshot is saved as BMP and the stream is rewound,
                                        // so the WPF bitmap decodes from the start.
                                        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
                                        ms.Position = 0;

                                        BitmapImage bi = new BitmapImage();
                                        bi.BeginInit();
                                        bi.StreamSource = ms;
                                        // OnLoad makes EndInit read the whole stream, so the image
                                        // stays valid after the MemoryStream is disposed; Freeze
                                        // then makes it read-only and usable from other threads.
                                        bi.CacheOption = BitmapCacheOption.OnLoad;
                                        bi.EndInit();
                                        bi.Freeze();
                                        // Committing before the return keeps the transaction from
                                        // being aborted when its using block ends.
                                        tx.Commit();
                                        return bi;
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
        }//MethodEnd

        /// <summary>
        /// Reads the library drawing into a side database opened for shared reading, copies the
        /// named block definition into db, and appends one reference to db's model space. A name
        /// that is absent from the library makes the block table lookup throw, which is logged and
        /// yields ObjectId.Null. _BuildPreview passes false for rotate.
        /// </summary>
        private static ObjectId CloneBlock(GEO.Point3d blockPlacementPoint, string blockName, string libraryPath, bool rotate, DBO.Database db)
        {
            try
            {
                using (DBO.Database libDB = new DBO.Database(false, true))
                {
                    libDB.ReadDwgFile(libraryPath, DBO.FileOpenMode.OpenForReadAndReadShare, true, null);
                    using (DBO.Transaction tx = libDB.TransactionManager.StartOpenCloseTransaction())
                    {
                        using (DBO.BlockTable bt = (DBO.BlockTable)tx.GetObject(libDB.BlockTableId, DBO.OpenMode.ForRead))
                        {
                            using (DBO.BlockTableRecord btr = (DBO.BlockTableRecord)tx.GetObject(bt[blockName], DBO.OpenMode.ForRead))
                            {
                                var ids = new ObjectIdCollection();
                                ids.Add(btr.ObjectId);
                                // DuplicateRecordCloning.Ignore keeps a same-named definition
                                // already in db instead of replacing it.
                                libDB.WblockCloneObjects(ids, db.BlockTableId, new IdMapping(), DuplicateRecordCloning.Ignore, false);

                                using (DBO.BlockTable bt2 = (DBO.BlockTable)tx.GetObject(db.BlockTableId, DBO.OpenMode.ForRead))
                                {
                                    using (DBO.BlockTableRecord btr2 = (DBO.BlockTableRecord)tx.GetObject(bt2[DBO.BlockTableRecord.ModelSpace], DBO.OpenMode.ForWrite))
                                    {
                                        using (BlockReference bref = new BlockReference(new GEO.Point3d(0, 0, 0), bt2[blockName]))
                                        {
                                            // An annotative reference gets the current
                                            // annotation scale added as a context.
                                            if (bref.Annotative == AnnotativeStates.True)
                                            {
                                                bref.AddContext(Active.Database.Cannoscale);
                                            }
                                            // Moves the reference so the centre of its extents
                                            // lands on the placement point. Extents (2,4)-(6,8)
                                            // have centre (4,6), so with the origin as placement
                                            // the position becomes (-4,-6).
                                            if (bref.Bounds != null) //to handle empty signs with non graphical entities
                                                bref.Position = new GEO.Point3d(blockPlacementPoint.X - (bref.GeometricExtents.MaxPoint.X + bref.GeometricExtents.MinPoint.X) / 2,
                                                    blockPlacementPoint.Y - (bref.GeometricExtents.MaxPoint.Y + bref.GeometricExtents.MinPoint.Y) / 2,
                                                    0.0);

                                            // The rotation is half a turn about the extents
                                            // centre, which after the move above lies on the
                                            // placement point.
                                            if (rotate == true)
                                            {
                                                GEO.Point3d centerPoint = new GEO.Point3d((bref.GeometricExtents.MaxPoint.X + bref.GeometricExtents.MinPoint.X) / 2,
                                                    (bref.GeometricExtents.MaxPoint.Y + bref.GeometricExtents.MinPoint.Y) / 2, 0.0);
                                                bref.TransformBy(GEO.Matrix3d.Rotation(Math.PI, GEO.Vector3d.ZAxis, centerPoint));
                                            }
                                            btr2.AppendEntity(bref); //bring open to Transaction to AppendEntity
                                            tx.AddNewlyCreatedDBObject(bref, true); //This needs to be here for any entity that is added to ModelSpace
                                            tx.Commit();
                                            // The id is read after the commit, once the reference
                                            // has been appended to db's model space.
                                            return bref.Id;

                                        }
                                    }
                                }
                            }

                        }
                    }

                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogError("AddSignPanelToDatabase - CloneBlock: " + ex.Message);
            }
            return ObjectId.Null;
        }//MethodEnd CloneBlock

        #endregion Private Methods

    }//ClassEnd
}
