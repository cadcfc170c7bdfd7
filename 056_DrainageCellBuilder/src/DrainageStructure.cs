/*
 * Builds a pair of MicroStation cell models, one 3D and one 2D, for a rectangular drainage box
 * from the dimensions held in a DrainageStructure instance. ShowMainForm opens the builder form
 * only when the active design file is a .cel file, and DrawDrainageStructure then creates the 3D
 * model and the 2D model, skipping either one whose name already exists. Each model is created and
 * activated first, and every drawing helper then adds its elements to the active model reference,
 * so that step must come before any drawing. The 2D cell is line work: wall rectangles, the grate
 * outline, skimmer and weir lines, and anchor and insertion markers. The 3D cell is a slab with
 * the interior, grate recess, weir notches and orifices cut out of it, built centred on the origin
 * and then lifted to span Z 0 to StructureDepth, plus separate skimmer solids, marker points and
 * an optional grate shared cell.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;
#nullable enable

namespace DrainageCellBuilder {
    /// <summary>
    /// Holds every dimension and option for one structure in public fields, and has static methods
    /// that turn those values into cell models. In plan, X runs across the width and Y along the
    /// length, with the front wall at negative Y, the back at positive Y, the left at negative X
    /// and the right at positive X.
    /// </summary>
    class DrainageStructure {
        /// <summary>
        /// Appended after finalCellNameBase to form both model names, which then get "_3D" or "_2D"
        /// added, so it decides whether DrawDrainageStructure finds a clash.
        /// </summary>
        public string structureCellName = "";
        public string baseStructureType = "";
        /// <summary>
        /// Passed as the description of both new models. It is not used in any geometry.
        /// </summary>
        public string structureDescription = "";

        /// <summary>
        /// Prefix of both model names. For example, base "DR_" and cell name "INLET1" give the
        /// models "DR_INLET1_3D" and "DR_INLET1_2D".
        /// </summary>
        public string finalCellNameBase = "";

        // structure element dimensions
        public double StructureDepth = 0;
        /// <summary>
        /// Outer size along X. The 2D outline runs from -StructureWidth/2 to +StructureWidth/2, and
        /// the 3D slab is built with this width.
        /// </summary>
        public double StructureWidth = 0;
        /// <summary>
        /// Outer size along Y. It also sets the length of the anchor line drawn from the origin in
        /// both cells.
        /// </summary>
        public double StructureLength = 0;
        /// <summary>
        /// The four wall thicknesses shrink the interior rectangle and set how deep the weir and
        /// orifice cutters reach through their own walls. Front is the -Y wall, back +Y, left -X
        /// and right +X.
        /// </summary>
        public double FrontThickness = 0;
        public double BackThickness = 0;
        public double LeftThickness = 0;
        public double RightThickness = 0;

        //grates
        public double GrateLength = 0;
        /// <summary>
        /// Outer X size of the grate recess and of the 2D grate rectangle.
        /// </summary>
        public double GrateWidth = 0;
        /// <summary>
        /// How far the grate recess reaches down from the top of the box.
        /// </summary>
        public double GrateDepth = 0;
        /// <summary>
        /// When null, empty or whitespace, no grate cell is placed. Otherwise the shared cell is
        /// made by this name after the cell-library key-in in Create3DCell.
        /// </summary>
        public string GrateCellName = "";


        //weirs
        // ------------------------------------------------------------------
        public bool PlaceFrontWeir = false;
        /// <summary>
        /// Every entry is centred on X = 0 across the front wall. Only its width and depth change
        /// the notch, so several entries all share the same centre line.
        /// </summary>
        public List<WeirData> frontWiers = new List<WeirData>();
        // ------------------------------------------------------------------
        public bool PlaceFrontOrifice = false;
        /// <summary>
        /// Each entry is placed at its own offset along the wall and its height below the top, and
        /// is round or square by its isRound flag.
        /// </summary>
        public List<OrificeData> frontOrifices = new List<OrificeData>();
        // ------------------------------------------------------------------
        public bool PlaceFrontSkimmer = false;
        /// <summary>
        /// How far the skimmer reaches out from the wall face, plus the overlap. It sets both the
        /// 2D side lines and the Y size of the 3D solid.
        /// </summary>
        public double FrontSkimmerLength = 0;
        /// <summary>
        /// Vertical size of the skimmer solid. Its top is set level with the top of the box.
        /// </summary>
        public double FrontSkimmerDepth = 0;
        /// <summary>
        /// Plate thickness. The 3D solid is StructureWidth plus twice this wide, and the 2D side
        /// lines sit half of it outside the outer corners.
        /// </summary>
        public double FrontSkimmerThickness = 0;
        /// <summary>
        /// Distance the skimmer reaches back over the front wall. The open end of the skimmer sits
        /// this far inside the outer face of the wall.
        /// </summary>
        public double FrontSkimmerOverlap = 0;
        // ------------------------------------------------------------------
        public bool PlaceBackWeir = false;
        /// <summary>
        /// Back-wall entries, centred on X = 0 across the +Y wall, the same as the front list.
        /// </summary>
        public List<WeirData> backWiers = new List<WeirData>();
        // ------------------------------------------------------------------
        public bool PlaceBackOrifice = false;
        public List<OrificeData> backOrifices = new List<OrificeData>();
        // ------------------------------------------------------------------
        public bool PlaceBackSkimmer = false;
        /// <summary>
        /// The back skimmer mirrors the front one about the X axis, so its length and overlap are
        /// measured toward +Y from the back face.
        /// </summary>
        public double BackSkimmerLength = 0;
        public double BackSkimmerDepth = 0;
        public double BackSkimmerThickness = 0;
        public double BackSkimmerOverlap = 0;
        // ------------------------------------------------------------------
        public bool PlaceLeftWeir = false;
        /// <summary>
        /// Left-wall entries, centred on Y = 0 across the -X wall. Their width runs along Y.
        /// </summary>
        public List<WeirData> leftWeirs = new List<WeirData>();
        // ------------------------------------------------------------------
        public bool PlaceLeftOrifice = false;
        public List<OrificeData> leftOrifices = new List<OrificeData>();
        // ------------------------------------------------------------------
        public bool PlaceLeftSkimmer = false;
        /// <summary>
        /// The left skimmer reaches out toward -X. Its plate thickness is added to StructureLength
        /// rather than to StructureWidth.
        /// </summary>
        public double LeftSkimmerLength = 0;
        public double LeftSkimmerDepth = 0;
        public double LeftSkimmerThickness = 0;
        public double LeftSkimmerOverlap = 0;
        // ------------------------------------------------------------------
        public bool PlaceRightWeir = false;
        /// <summary>
        /// Right-wall entries, centred on Y = 0 across the +X wall.
        /// </summary>
        public List<WeirData> rightWiers = new List<WeirData>();
        // ------------------------------------------------------------------
        public bool PlaceRightOrifice = false;
        public List<OrificeData> rightOrifices = new List<OrificeData>();
        // ------------------------------------------------------------------
        public bool PlaceRightSkimmer = false;
        /// <summary>
        /// The right skimmer mirrors the left one, reaching out toward +X.
        /// </summary>
        public double RightSkimmerLength = 0;
        public double RightSkimmerDepth = 0;
        public double RightSkimmerThickness = 0;
        public double RightSkimmerOverlap = 0;



        /// <summary>
        /// Entry point that opens the builder form modally. adminMode is passed straight to
        /// FormMain, and the form is shown only when a cell library is the active file.
        /// </summary>
        public static void ShowMainForm( bool adminMode) {

            // The form is built before the file check, so it is created even when the check fails
            // and the form is never shown.
            FormMain caller = new FormMain(adminMode);
            string currentFileName = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.FullName;
            // The extension test ignores case, so "LIB.CEL" and "lib.cel" both pass. Any other
            // active file only gets the warning box.
            if (currentFileName.ToLower().EndsWith(".cel")) {
                // The title shows the executing assembly's version so the running build can be
                // identified from the dialog.
                caller.Text = "Drainage Cell Builder (" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() + ")";
                caller.ShowDialog();
            } else {
                MessageBox.Show("Cels must be created in a *.cel file, you are currently not in a cel file.\r\nProgram aborted", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Builds the 3D cell first and then the 2D cell, each in its own new model. Each part is
        /// checked on its own, so an existing 3D model blocks only the 3D part and the 2D model is
        /// still made, and the reverse.
        /// </summary>
        public static void DrawDrainageStructure(DrainageStructure drainageStructure, SymbologySettings symbology) {

            // Unit slab that carries the 3D level and ByLevel symbology. Every slab made in
            // Create3DCell and its helpers is created from it.
            SmartSolidElement templateSolidElement = CreateTemplateSolidElement(symbology);
            LineElement lineElement = CreateTemplateElement(symbology);
            // Names are built from the same two fields with different suffixes, which keeps each
            // 3D and 2D pair together in the library.
            string cellName3D = drainageStructure.finalCellNameBase + drainageStructure.structureCellName + "_3D";
            string cellName2D = drainageStructure.finalCellNameBase + drainageStructure.structureCellName + "_2D";
            // The lookup ignores case, so "dr_inlet1_3d" already present also blocks
            // "DR_INLET1_3D".
            if (!DoesModelnameExist(cellName3D)) {
                DrainageStructure.Create3DCell(cellName3D, drainageStructure, templateSolidElement, symbology);
            } else {
                MessageBox.Show("Cell cannot be created a 3D model named :" + cellName3D + " already exists", "Model already exists");
            }
            if (!DoesModelnameExist(cellName2D)) {
                DrainageStructure.Create2DCell(cellName2D, drainageStructure, lineElement, symbology);
            } else {
                MessageBox.Show("Cell cannot be created a 2D model named :" + cellName2D + " already exists", "Model already exists");
            }
        }

        /// <summary>
        /// Draws the plan view. It adds, in order, the outer wall rectangle, the inner rectangle,
        /// the grate rectangle, skimmer lines, weir lines, the anchor line and the insertion point,
        /// all into the newly activated 2D model.
        /// </summary>
        private static void Create2DCell(string cellName2D, DrainageStructure drainageStructure, LineElement templateElement, SymbologySettings symbology) {

            // Creating the model also activates it. If creation fails, the message has already
            // been shown and nothing is drawn.
            if (CreateNew2DModel(cellName2D, drainageStructure.structureDescription)) {
                // Read after activation so the anchor and insertion elements go into the new 2D
                // model and not the model that was active before.
                ModelReference modelRef = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;

                //structure box
                Point3d[] corners = new Point3d[4];
                // Corners go clockwise from back-left: [0] back-left, [1] back-right, [2]
                // front-right, [3] front-left. For width 4 and length 6 they are (-2,3), (2,3),
                // (2,-3), (-2,-3). Draw2DSkimmers relies on this order.
                corners[0].X = -drainageStructure.StructureWidth / 2;
                corners[0].Y = drainageStructure.StructureLength / 2;
                corners[1].X = drainageStructure.StructureWidth / 2;
                corners[1].Y = drainageStructure.StructureLength / 2;
                corners[2].X = drainageStructure.StructureWidth / 2;
                corners[2].Y = -drainageStructure.StructureLength / 2;
                corners[3].X = -drainageStructure.StructureWidth / 2;
                corners[3].Y = -drainageStructure.StructureLength / 2;
                // Z is left at 0, so the plan lines lie in the model's base plane.
                CreateRectangle(corners, symbology.Structure2DLevelName);



                //interior box
                Point3d[] interiorCorners = new Point3d[4];
                // Each side moves in by its own wall thickness. For width 4, length 6 and every
                // thickness 0.5, the corners become (-1.5,2.5), (1.5,2.5), (1.5,-2.5),
                // (-1.5,-2.5).
                interiorCorners[0].X = -drainageStructure.StructureWidth / 2 + drainageStructure.LeftThickness;
                interiorCorners[0].Y = drainageStructure.StructureLength / 2 - drainageStructure.BackThickness;
                interiorCorners[1].X = drainageStructure.StructureWidth / 2 - drainageStructure.RightThickness;
                interiorCorners[1].Y = drainageStructure.StructureLength / 2 - drainageStructure.BackThickness;
                interiorCorners[2].X = drainageStructure.StructureWidth / 2 - drainageStructure.RightThickness;
                interiorCorners[2].Y = -drainageStructure.StructureLength / 2 + drainageStructure.FrontThickness;
                interiorCorners[3].X = -drainageStructure.StructureWidth / 2 + drainageStructure.LeftThickness;
                interiorCorners[3].Y = -drainageStructure.StructureLength / 2 + drainageStructure.FrontThickness;
                CreateRectangle(interiorCorners, symbology.Structure2DLevelName);

                //draw grate box
                interiorCorners = new Point3d[4];
                // A fresh array is assigned so the grate outline does not share points with the
                // interior rectangle. The grate is centred on the origin, like the box.
                interiorCorners[0].X = -drainageStructure.GrateWidth / 2;
                interiorCorners[0].Y = drainageStructure.GrateLength / 2;
                interiorCorners[1].X = drainageStructure.GrateWidth / 2;
                interiorCorners[1].Y = drainageStructure.GrateLength / 2;
                interiorCorners[2].X = drainageStructure.GrateWidth / 2;
                interiorCorners[2].Y = -drainageStructure.GrateLength / 2;
                interiorCorners[3].X = -drainageStructure.GrateWidth / 2;
                interiorCorners[3].Y = -drainageStructure.GrateLength / 2;
                CreateRectangle(interiorCorners, symbology.Structure2DLevelName);

                // draw skimmer lines
                Draw2DSkimmers(drainageStructure, corners, symbology);

                // draw weir lines
                Draw2DWeirs(drainageStructure, corners, symbology);

                //long anchor line element for cell
                LineElement anchorLine = CreateAnchorLine(drainageStructure.StructureLength, symbology);
                // The anchor runs from the origin along +Y for StructureLength, the same line that
                // is put in the 3D cell.
                modelRef.AddElement(anchorLine);

                //structure insertion point
                LineElement insertionPoint = CreateInsertionPoint(symbology);
                // A zero-length line at the origin marks the insertion point of the 2D cell.
                modelRef.AddElement(insertionPoint);
            }
        }

        /// <summary>
        /// Adds four separate line elements on the given level, from pts[0] to pts[1], pts[1] to
        /// pts[2], pts[2] to pts[3], and pts[3] back to pts[0]. The array must hold at least four
        /// points in perimeter order, or the edges cross.
        /// </summary>
        private static void CreateRectangle(Point3d[] pts, string levelName) {

            LineElement line1 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref pts[0], ref pts[1]);
            SetLineSymbology(line1, levelName);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(line1);

            LineElement line2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref pts[1], ref pts[2]);
            SetLineSymbology(line2, levelName);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(line2);

            LineElement line3 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref pts[2], ref pts[3]);
            SetLineSymbology(line3, levelName);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(line3);

            LineElement line4 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref pts[3], ref pts[0]);
            SetLineSymbology(line4, levelName);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(line4);
        }

        /// <summary>
        /// Marks each weir notch in plan with two short lines across the wall thickness, one at
        /// each edge of the notch. There is no offset, so every notch is drawn centred on its wall.
        /// </summary>
        private static void Draw2DWeirs(DrainageStructure drainageStructure, Point3d[] cornerPoint3Ds, SymbologySettings symbology) {

            if (drainageStructure.PlaceFrontWeir == true) {
                foreach(WeirData wd in drainageStructure.frontWiers) {
                    // start weir location 2D
                    Point3d startWeirPoint = new Point3d();
                    // Starts on the outer face of the front wall. For width 2, length 6 and front
                    // thickness 0.5, the first line runs from (-1,-3) to (-1,-2.5).
                    startWeirPoint.Y = -drainageStructure.StructureLength / 2;
                    startWeirPoint.X = -wd.width / 2;

                    // end weir location 2D
                    Point3d endWeirPoint = new Point3d();
                    // Ends on the inner face, FrontThickness toward +Y, so the line spans exactly
                    // the wall.
                    endWeirPoint.Y = startWeirPoint.Y + drainageStructure.FrontThickness;
                    endWeirPoint.X = startWeirPoint.X;

                    //add weir to model
                    LineElement weirLine = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint, ref endWeirPoint);
                    SetLineSymbology(weirLine, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine);

                    // start weir location 2D
                    Point3d startWeirPoint2 = new Point3d();
                    // Second edge of the same notch, mirrored to +width/2.
                    startWeirPoint2.Y = -drainageStructure.StructureLength / 2;
                    startWeirPoint2.X = wd.width / 2;

                    // end weir location 2D
                    Point3d endWeirPoint2 = new Point3d();
                    endWeirPoint2.Y = startWeirPoint2.Y + drainageStructure.FrontThickness;
                    endWeirPoint2.X = startWeirPoint2.X;

                    //add weir to model
                    LineElement weirLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint2, ref endWeirPoint2);
                    SetLineSymbology(weirLine2, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine2);
                }
            }

            if (drainageStructure.PlaceBackWeir == true) {

                // The back wall starts at +StructureLength/2 and steps toward -Y by BackThickness
                // to reach its inner face.
                foreach(WeirData wd in drainageStructure.backWiers) {

                    // start weir location 2D
                    Point3d startWeirPoint = new Point3d();
                    startWeirPoint.Y = drainageStructure.StructureLength / 2;
                    startWeirPoint.X = -wd.width / 2;

                    // end weir location 2D
                    Point3d endWeirPoint = new Point3d();
                    endWeirPoint.Y = startWeirPoint.Y - drainageStructure.BackThickness;
                    endWeirPoint.X = startWeirPoint.X;

                    //add weir to model
                    LineElement weirLine = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint, ref endWeirPoint);
                    SetLineSymbology(weirLine, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine);

                    // start weir location 2D
                    Point3d startWeirPoint2 = new Point3d();
                    startWeirPoint2.Y = drainageStructure.StructureLength / 2;
                    startWeirPoint2.X = wd.width / 2;

                    // end weir location 2D
                    Point3d endWeirPoint2 = new Point3d();
                    endWeirPoint2.Y = startWeirPoint2.Y - drainageStructure.BackThickness;
                    endWeirPoint2.X = startWeirPoint2.X;

                    //add weir to model
                    LineElement weirLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint2, ref endWeirPoint2);
                    SetLineSymbology(weirLine2, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine2);
                }
            }

            if (drainageStructure.PlaceLeftWeir == true) { 

                // On the side walls the notch width runs along Y, so the two edge lines lie at Y =
                // ±width/2 and cross the wall in X.
                foreach(WeirData wd in drainageStructure.leftWeirs) {
                
                    // start upper weir location 2D
                    Point3d startWeirPoint = new Point3d();
                    startWeirPoint.X = -drainageStructure.StructureWidth / 2;
                    startWeirPoint.Y = wd.width / 2;

                    // end upper weir location 2D
                    Point3d endWeirPoint = new Point3d();
                    // The left wall's inner face is LeftThickness toward +X from
                    // -StructureWidth/2.
                    endWeirPoint.X = startWeirPoint.X + drainageStructure.LeftThickness;
                    endWeirPoint.Y = startWeirPoint.Y;

                    //add upper weir to model
                    LineElement weirLine = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint, ref endWeirPoint);
                    SetLineSymbology(weirLine, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine);

                    // start weir location 2D
                    Point3d startWeirPoint2 = new Point3d();
                    startWeirPoint2.X = -drainageStructure.StructureWidth / 2;
                    startWeirPoint2.Y = -wd.width / 2;

                    // end weir location 2D
                    Point3d endWeirPoint2 = new Point3d();
                    endWeirPoint2.X = startWeirPoint2.X + drainageStructure.LeftThickness;
                    endWeirPoint2.Y = startWeirPoint2.Y;

                    //add weir to model
                    LineElement weirLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint2, ref endWeirPoint2);
                    SetLineSymbology(weirLine2, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine2);
                }
            }

            if (drainageStructure.PlaceRightWeir == true) {
                // For the right wall the line starts on the +X outer face and steps toward -X by
                // RightThickness.
                foreach(WeirData wd in drainageStructure.rightWiers) {

                    // start upper weir location 2D
                    Point3d startWeirPoint = new Point3d();
                    startWeirPoint.X = drainageStructure.StructureWidth / 2;
                    startWeirPoint.Y = wd.width / 2;

                    // end upper weir location 2D
                    Point3d endWeirPoint = new Point3d();
                    endWeirPoint.X = startWeirPoint.X - drainageStructure.RightThickness;
                    endWeirPoint.Y = startWeirPoint.Y;

                    //add upper weir to model
                    LineElement weirLine = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint, ref endWeirPoint);
                    SetLineSymbology(weirLine, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine);

                    // start weir location 2D
                    Point3d startWeirPoint2 = new Point3d();
                    startWeirPoint2.X = drainageStructure.StructureWidth / 2;
                    startWeirPoint2.Y = -wd.width / 2;

                    // end weir location 2D
                    Point3d endWeirPoint2 = new Point3d();
                    endWeirPoint2.X = startWeirPoint2.X - drainageStructure.RightThickness;
                    endWeirPoint2.Y = startWeirPoint2.Y;

                    //add weir to model
                    LineElement weirLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startWeirPoint2, ref endWeirPoint2);
                    SetLineSymbology(weirLine2, symbology.Weir2DLevelName);
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(weirLine2);
                }
            }
        }

        /// <summary>
        /// Draws each chosen skimmer in plan as three lines forming a U outside its wall. The two
        /// lines along the skimmer lie on the centre lines of its side plates, half a plate
        /// thickness outside the box corners, and the third line closes the far end.
        /// </summary>
        private static void Draw2DSkimmers(DrainageStructure drainageStructure, Point3d[] cornerPoint3Ds, SymbologySettings symbology) {
            if (drainageStructure.PlaceFrontSkimmer == true) {
                Point3d startSkimmerPoint = new Point3d();

                // size skimmer per County Standards
                // skimmer width is equal to the width of the outside of the box , which is the width of the nside of the box plus 2 * the skimmer thickness
                // skimmer length:  is not specified, so the inside of the box is used, and extended out by the difference in the two thicknesses.

                startSkimmerPoint.X = cornerPoint3Ds[3].X - drainageStructure.FrontSkimmerThickness / 2;
                startSkimmerPoint.Y = cornerPoint3Ds[3].Y + drainageStructure.FrontSkimmerOverlap;

                Point3d endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X;
                // The skimmer reaches toward -Y, away from the front face, so the length is
                // subtracted.
                endSkimmerPoint.Y = startSkimmerPoint.Y - drainageStructure.FrontSkimmerLength;

                //skimmer rods / weirs 2D outer side

                LineElement skimmerLine1 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine1, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine1);

                // bottom skimmer line in front

                startSkimmerPoint = new Point3d();
                // The end line at Y -4.75 in the same example, running from X -2.25 across
                // StructureWidth plus one thickness to X 2.25.
                startSkimmerPoint.X = cornerPoint3Ds[3].X - drainageStructure.FrontSkimmerThickness / 2;
                startSkimmerPoint.Y = cornerPoint3Ds[3].Y + drainageStructure.FrontSkimmerOverlap - drainageStructure.FrontSkimmerLength;

                endSkimmerPoint = new Point3d();
                // Adding StructureWidth + thickness to a start point already half a thickness
                // outside the box puts the end half a thickness outside the opposite corner.
                endSkimmerPoint.X = startSkimmerPoint.X + drainageStructure.StructureWidth + drainageStructure.FrontSkimmerThickness;
                endSkimmerPoint.Y = startSkimmerPoint.Y;

                LineElement skimmerLine3 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine3, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine3);

                //skimmer rods / weirs 2D inner side
                startSkimmerPoint = new Point3d();
                // Mirror of the first side line. In the example it is at X 2.25, taken from the
                // back-right corner's X, which is the same as the front-right corner's X.
                startSkimmerPoint.X = cornerPoint3Ds[1].X + drainageStructure.FrontSkimmerThickness / 2;
                startSkimmerPoint.Y = cornerPoint3Ds[3].Y + drainageStructure.FrontSkimmerOverlap;

                endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X;
                endSkimmerPoint.Y = startSkimmerPoint.Y - drainageStructure.FrontSkimmerLength;

                LineElement skimmerLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine2, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine2);
            }

            if (drainageStructure.PlaceBackSkimmer == true) {
                Point3d startSkimmerPoint = new Point3d();

                // size skimmer per County Standards
                // skimmer width is equal to the width of the outside of the box , which is the width of the nside of the box plus 2 * the skimmer thickness
                // skimmer length:  is not specified, so the inside of the box is used, and extended out by the difference in the two thicknesses.

                startSkimmerPoint.X = cornerPoint3Ds[0].X - drainageStructure.BackSkimmerThickness / 2;
                startSkimmerPoint.Y = cornerPoint3Ds[0].Y - drainageStructure.BackSkimmerOverlap;

                Point3d endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X;
                // The back skimmer reaches toward +Y, so the length is added here, where the front
                // skimmer subtracts it.
                endSkimmerPoint.Y = startSkimmerPoint.Y + drainageStructure.BackSkimmerLength;

                //skimmer rods / weirs 2D outer side
                LineElement skimmerLine1 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine1, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine1);

                // bottom skimmer line in Back
                startSkimmerPoint = new Point3d();
                startSkimmerPoint.X = cornerPoint3Ds[0].X - drainageStructure.BackSkimmerThickness / 2;
                // End line at Y 3 - 0.25 + 2 = 4.75 in the example, spanning X -2.25 to 2.25.
                startSkimmerPoint.Y = cornerPoint3Ds[0].Y - drainageStructure.BackSkimmerOverlap + drainageStructure.BackSkimmerLength;

                endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X + drainageStructure.StructureWidth + drainageStructure.BackSkimmerThickness;
                endSkimmerPoint.Y = startSkimmerPoint.Y;

                LineElement skimmerLine3 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine3, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine3);

                //skimmer rods / weirs 2D inner side
                startSkimmerPoint = new Point3d();
                // Right side line of the back skimmer at X 2.25, starting inside the back wall by
                // the overlap.
                startSkimmerPoint.X = cornerPoint3Ds[1].X + drainageStructure.BackSkimmerThickness / 2;
                startSkimmerPoint.Y = cornerPoint3Ds[0].Y - drainageStructure.BackSkimmerOverlap;

                endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X;
                endSkimmerPoint.Y = startSkimmerPoint.Y + drainageStructure.BackSkimmerLength;

                LineElement skimmerLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine2, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine2);
            }

            if (drainageStructure.PlaceLeftSkimmer == true) {
                
                // create the Left Skimmer lines
                Point3d startSkimmerPoint = new Point3d();
                // The left skimmer's lines run along X. The first starts on the back-left corner
                // moved in by the overlap, half a thickness outside in Y. In the front example it
                // runs from (-1.75, 3.25) to (-3.75, 3.25).
                startSkimmerPoint.X = cornerPoint3Ds[0].X + drainageStructure.LeftSkimmerOverlap;
                startSkimmerPoint.Y = cornerPoint3Ds[0].Y + drainageStructure.LeftSkimmerThickness / 2;

                Point3d endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X - drainageStructure.LeftSkimmerLength;
                endSkimmerPoint.Y = startSkimmerPoint.Y;

                //skimmer top rods / weirs 2D
                LineElement skimmerLine1 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine1, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine1);

                // The far end of the first line is kept so the closing line can join the two far
                // ends without working them out again.
                Point3d topEndSkimmerPoint = endSkimmerPoint;

                // skimmer rods / weirs 2D bottom of skimmer
                startSkimmerPoint = new Point3d();
                // Second line from the front-left corner, half a thickness toward -Y: (-1.75,
                // -3.25) to (-3.75, -3.25).
                startSkimmerPoint.X = cornerPoint3Ds[3].X + drainageStructure.LeftSkimmerOverlap;
                startSkimmerPoint.Y = cornerPoint3Ds[3].Y - drainageStructure.LeftSkimmerThickness / 2;

                endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X - drainageStructure.LeftSkimmerLength;
                endSkimmerPoint.Y = startSkimmerPoint.Y;

                LineElement skimmerLine3 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine3, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine3);

                //skimmer rods / weirs 2D
                LineElement skimmerLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref topEndSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine2, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine2);
            }

            if (drainageStructure.PlaceRightSkimmer == true) {

                // create the Right Skimmer lines, top of skimmer rod
                Point3d startSkimmerPoint = new Point3d();
                // Mirror of the left skimmer. From the back-right corner moved back by the
                // overlap: (1.75, 3.25) to (3.75, 3.25) in the example.
                startSkimmerPoint.X = cornerPoint3Ds[1].X - drainageStructure.RightSkimmerOverlap;
                startSkimmerPoint.Y = cornerPoint3Ds[1].Y + drainageStructure.RightSkimmerThickness / 2;

                Point3d endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X + drainageStructure.RightSkimmerLength;
                endSkimmerPoint.Y = startSkimmerPoint.Y;

                //skimmer rods / weirs 2D
                LineElement skimmerLine1 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine1, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine1);

                Point3d topEndSkimmerPoint = endSkimmerPoint;

                // bottom rod of skimmer, 
                startSkimmerPoint = new Point3d();
                // Uses the front-right corner, half a thickness toward -Y, so it sits at Y -3.25.
                startSkimmerPoint.X = cornerPoint3Ds[2].X - drainageStructure.RightSkimmerOverlap;
                startSkimmerPoint.Y = cornerPoint3Ds[2].Y - drainageStructure.RightSkimmerThickness / 2;

                endSkimmerPoint = new Point3d();
                endSkimmerPoint.X = startSkimmerPoint.X + drainageStructure.RightSkimmerLength;
                endSkimmerPoint.Y = startSkimmerPoint.Y;

                LineElement skimmerLine3 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine3, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine3);


                //outer rod of skimmer / weirs 2D
                LineElement skimmerLine2 = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref topEndSkimmerPoint, ref endSkimmerPoint);
                SetLineSymbology(skimmerLine2, symbology.Skimmer2DLevelName);
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLine2);
            }
        }

        /// <summary>
        /// Puts the line on the named level and sets color, style and weight to ByLevel, so they
        /// follow whatever that level defines. Only the level is looked up by name.
        /// </summary>
        private static void SetLineSymbology(LineElement lineElement, string levelName) {
            Bentley.Interop.MicroStationDGN.Level? level2D = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(levelName);
            lineElement.Level = level2D;
            lineElement.Color = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ByLevelColor();
            lineElement.LineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ByLevelLineStyle();
            lineElement.LineWeight = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ByLevelLineWeight();
        }

        /// <summary>
        /// Builds the 3D cell in the new active model. Marker points go in first, then a slab is
        /// cut for the interior, the grate recess, weirs and orifices, and skimmers are added as
        /// separate solids. Last, the cut box is lifted from its centred position so it spans Z 0
        /// to StructureDepth and is added.
        /// </summary>
        private static void Create3DCell(string cellName3D, DrainageStructure drainageStructure, SmartSolidElement templateSolid, SymbologySettings symbology) {
            // --- Create intial 3D structure

            // Create a new 3d cell model with the  structure name and description
            // create the structure slab, reccess with void, subtract void from slab.
            if (CreateNew3DModel(cellName3D, drainageStructure.structureDescription)) {
                // prepare to place solid 3d components, start by getting pointer to  active model reference
                List<Element> elements = new List<Element>();
                // Read after activation so that every element added below goes into the new 3D
                // model.
                ModelReference modelRef = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;

                // anchor line element for future manipulation of cells
                LineElement anchorLine = CreateAnchorLine(drainageStructure.StructureLength, symbology);
                modelRef.AddElement(anchorLine);

                // elevation point element for future manipulation of cells
                LineElement elevationPoint = CreateElevationPoint(drainageStructure.StructureDepth, symbology);
                modelRef.AddElement(elevationPoint);

                // A zero-length line at the origin, which is the bottom centre of the box once it
                // has been lifted.
                LineElement bottomAnchorPoint = CreateBottomAnchorPoint(symbology);
                modelRef.AddElement(bottomAnchorPoint);



                //outer box element
                SmartSolidElement smartSolid =
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, drainageStructure.StructureWidth,
                            drainageStructure.StructureLength, drainageStructure.StructureDepth);

                //inner box element
                SmartSolidElement innnerBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid,
                        drainageStructure.StructureWidth - drainageStructure.LeftThickness - drainageStructure.RightThickness,
                        drainageStructure.StructureLength - drainageStructure.FrontThickness - drainageStructure.BackThickness,
                        drainageStructure.StructureDepth);

                // move the inner box so that it is inside, not on top of the center top of the outer box
                Point3d innerBoxMove = new Point3d();

                // then substract the inner from outer box
                SmartSolidElement subtractedOuterBox =
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(smartSolid, innnerBox);
                // This transform is replaced before use. The interior slab is subtracted where it
                // was created, so it and the outer slab share centre and depth, and the cut goes
                // through the full height, leaving four walls open top and bottom.
                Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(innerBoxMove);

                //grate element
                SmartSolidElement grate =
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, drainageStructure.GrateWidth,
                            drainageStructure.GrateLength, drainageStructure.GrateDepth);



                // then substract the grate solid from structure
                innerBoxMove.X = 0;
                // Every cutter from here on is placed in the centred frame, where the outer slab
                // spans Z ±StructureDepth/2, so all subtractions must happen before the final
                // lift.
                innerBoxMove.Y = 0;
                // Puts the grate's top level with the box top. For depth 6 and grate depth 0.5,
                // the centre moves to Z 2.75, so the recess spans Z 2.5 to 3.
                innerBoxMove.Z = drainageStructure.StructureDepth / 2 - drainageStructure.GrateDepth / 2;
                move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(innerBoxMove);
                Transform3d subMove = move;
                // Shared variable names carry through: innerBoxMove and move are both reused for
                // the grate cell and for the final lift further down.
                grate.Transform(subMove);
                // Each subtraction returns a new solid, which replaces subtractedOuterBox so that
                // the next cut works on the result so far.
                subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, grate);

                // Front Skimmer element
                if (drainageStructure.PlaceFrontSkimmer == true) {
                    // The skimmer helpers add their own solids to the model and already place them
                    // in the lifted frame, so they are not subtracted and are not moved again.
                    SmartSolidElement frontSkimmer = CreateFrontSkimmerSolid(drainageStructure, templateSolid);
                }

                // Back Skimmer element
                if (drainageStructure.PlaceBackSkimmer == true) {
                    SmartSolidElement backSkimmer = CreateBackSkimmerSolid(drainageStructure, templateSolid);
                }

                // Left Skimmer element
                if (drainageStructure.PlaceLeftSkimmer == true) {
                    SmartSolidElement leftSkimmer = CreateLeftSkimmerSolid(drainageStructure, templateSolid);
                }

                // Right Skimmer element
                if (drainageStructure.PlaceRightSkimmer == true) {
                    SmartSolidElement rightSkimmer = CreateRightSkimmerSolid(drainageStructure, templateSolid);
                }

                //  front weir element
                if (drainageStructure.PlaceFrontWeir == true) {
                    // Weir cutters come back already placed in the centred frame. They are
                    // subtracted one after another, so several notches on one wall build up in the
                    // same box.
                    List<SmartSolidElement> frontWeir = CreateFrontWeirSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement wier2D in frontWeir) {
                        // An empty list leaves the box as it was, even when the flag is set.
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, wier2D);
                    }
                }

                // back weir element
                if (drainageStructure.PlaceBackWeir == true) {
                    List<SmartSolidElement> backWeir = CreateBackWeirSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement wier2D in backWeir) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, wier2D);
                    }
                }

                //  left weir element
                if (drainageStructure.PlaceLeftWeir == true) {
                    List<SmartSolidElement> leftWeir = CreateLeftWeirSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement wier2D in leftWeir) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, wier2D);
                    }
                }

                //right weir element
                if (drainageStructure.PlaceRightWeir == true) {
                    List<SmartSolidElement> rightWeir = CreateRightWeirSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement wier2D in rightWeir) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, wier2D);
                    }
                }

                // front orifice element
                if (drainageStructure.PlaceFrontOrifice == true) {
                    // Orifices are cut after the weirs. Both kinds are subtracted from the same
                    // running solid, so an orifice that overlaps a notch only removes what is
                    // still there.
                    List<SmartSolidElement> frontOrifice = CreateFrontOrificeSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement orifice in frontOrifice) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, orifice);
                    }
                }

                // back orifice element
                if (drainageStructure.PlaceBackOrifice == true) {
                    List<SmartSolidElement> backOrifice = CreateBackOrificeSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement orifice in backOrifice) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, orifice);
                    }
                }

                // left orifice element
                if (drainageStructure.PlaceLeftOrifice == true) {
                    List<SmartSolidElement> leftOrifice = CreateLeftOrificeSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement orifice in leftOrifice) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, orifice);
                    }
                }

                // right orifice element
                if (drainageStructure.PlaceRightOrifice == true) {
                    List<SmartSolidElement> rightOrifice = CreateRightOrificeSolids(drainageStructure, templateSolid);

                    foreach (SmartSolidElement orifice in rightOrifice) {
                        subtractedOuterBox = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(subtractedOuterBox, orifice);
                    }
                }

                // A null, empty or whitespace name skips the grate cell entirely.
                if (string.IsNullOrWhiteSpace(drainageStructure.GrateCellName) == false) {
                    //attempt to place the user specified grate cell
                    try {
                        // Sends a key-in to attach the cell library named in the string, so the
                        // shared cell below can be found by name. The true flag is passed to
                        // SendCommand together with the text.
                        Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendCommand("rc=Drain3DGrates.cel", true);
                        innerBoxMove.X = 0;
                        innerBoxMove.Y = 0;
                        // The cell origin is set at the box top in the lifted frame, because this
                        // element is added straight away and not moved with the box.
                        innerBoxMove.Z = drainageStructure.StructureDepth;
                        Point3d zeroVector = new Point3d();
                        // Identity rotation keeps the grate cell aligned to the box axes.
                        SharedCellElement grateCell = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateSharedCellElement2(drainageStructure.GrateCellName, innerBoxMove, zeroVector, true, Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Matrix3dIdentity());
                        Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(grateCell);
                    } catch (Exception) {
                        // Any failure while attaching or placing the cell only shows this message,
                        // and the structure solid is still lifted and added afterwards.
                        MessageBox.Show("Error trying to place grate cell: " + drainageStructure.GrateCellName);
                    }                   
                }

                // add structure to a list of elements, move back up to z=0 and add the structure and other elements to the current model (3D cell being created)
                elements.Add(subtractedOuterBox);

                // Final lift by half the depth. For depth 6 the centred box spanning Z -3 to 3
                // moves to 0 to 6, so its bottom matches the bottom anchor point and its top
                // matches the elevation point.
                innerBoxMove.X = 0;
                innerBoxMove.Y = 0;
                innerBoxMove.Z = drainageStructure.StructureDepth / 2;
                move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(innerBoxMove);
                subMove = move;
                // The transform changes the solid in place, so the cuts made in the centred frame
                // move with it.
                subtractedOuterBox.Transform(subMove);

                // Added last, after the markers, skimmers and grate cell, so the box is the final
                // element put in the model.
                modelRef.AddElement(subtractedOuterBox);
            }
        }

        /// <summary>
        /// Makes one notch cutter per front weir. Each is a slab weir width by FrontThickness by
        /// weir depth, centred on X = 0 inside the front wall with its top level with the box top
        /// in the centred frame.
        /// </summary>
        private static List<SmartSolidElement> CreateFrontWeirSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (WeirData wd in drainageStructure.frontWiers) {
                // The cutter's Y size equals the wall thickness, so it removes exactly the wall
                // and nothing inside or outside it.
                SmartSolidElement frontWeir = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, wd.width,
                                drainageStructure.FrontThickness, wd.depth);

                // move such that weir is taller and moves into the wall from inside
                Point3d frontWeirMove = new Point3d();

                // assumes structure slab is centered at [0,0] origin
                frontWeirMove.X = 0;
                // Centres the cutter in the wall. For length 6 and thickness 0.5, Y = -3 + 0.25 =
                // -2.75, so it spans Y -3 to -2.5.
                frontWeirMove.Y = -drainageStructure.StructureLength / 2 + drainageStructure.FrontThickness / 2;
                // Top level with the box top. For depth 6 and weir depth 1.5, Z = 3 - 0.75 = 2.25,
                // so it spans Z 1.5 to 3, which becomes 4.5 to 6 after the lift.
                frontWeirMove.Z = drainageStructure.StructureDepth / 2 - wd.depth / 2;

                Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(frontWeirMove);
                Transform3d subMove = move;
                frontWeir.Transform(subMove);
                outList.Add(frontWeir);
            }

            return outList;
        }

        /// <summary>
        /// Mirror of the front weir cutters on the +Y wall, using BackThickness.
        /// </summary>
        private static List<SmartSolidElement> CreateBackWeirSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (WeirData wd in drainageStructure.backWiers) {
                SmartSolidElement backWeir = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, wd.width,
                                drainageStructure.BackThickness, wd.depth);

                // move such that weir is taller and moves into the wall from inside
                Point3d backWeirMove = new Point3d();

                // assumes structure slab is centered at [0,0] origin
                backWeirMove.X = 0;
                // For length 6 and back thickness 0.5, Y = 3 - 0.25 = 2.75, the centre of the back
                // wall.
                backWeirMove.Y = drainageStructure.StructureLength / 2 - drainageStructure.BackThickness / 2;
                backWeirMove.Z = drainageStructure.StructureDepth / 2 - wd.depth / 2;

                Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(backWeirMove);
                Transform3d subMove = move;
                backWeir.Transform(subMove);
                outList.Add(backWeir);
            }

            return outList;
        }

        /// <summary>
        /// Side-wall weir cutters swap the first two slab sizes: the wall thickness runs along X
        /// and the weir width along Y.
        /// </summary>
        private static List<SmartSolidElement> CreateLeftWeirSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (WeirData wd in drainageStructure.leftWeirs) {
                SmartSolidElement leftWeir = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid,
                                drainageStructure.LeftThickness, wd.width, wd.depth);

                // move such that weir is taller and moves into the wall from inside
                Point3d leftWeirMove = new Point3d();
                // Centre of the left wall. For width 4 and thickness 0.5, X = -2 + 0.25 = -1.75.
                leftWeirMove.X = -drainageStructure.StructureWidth / 2 + drainageStructure.LeftThickness / 2;
                leftWeirMove.Y = 0;
                leftWeirMove.Z = drainageStructure.StructureDepth / 2 - wd.depth / 2;

                Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(leftWeirMove);
                Transform3d subMove = move;
                leftWeir.Transform(subMove);
                outList.Add(leftWeir);
            }

            return outList;
        }

        /// <summary>
        /// Mirror of the left cutters on the +X wall, using RightThickness.
        /// </summary>
        private static List<SmartSolidElement> CreateRightWeirSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (WeirData wd in drainageStructure.rightWiers) {
                SmartSolidElement rightWeir = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid,
                                drainageStructure.RightThickness, wd.width, wd.depth);

                // move such that weir is taller and moves into the wall from inside
                Point3d rightWeirMove = new Point3d();
                // Centre of the right wall, X = 2 - 0.25 = 1.75 for width 4 and thickness 0.5.
                rightWeirMove.X = drainageStructure.StructureWidth / 2 - drainageStructure.RightThickness / 2;
                rightWeirMove.Y = 0;
                rightWeirMove.Z = drainageStructure.StructureDepth / 2 - wd.depth / 2;

                Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(rightWeirMove);
                rightWeir.Transform(move);
                outList.Add(rightWeir);
            }

            return outList;
        }

        /// <summary>
        /// Makes one cutter per front orifice. Round entries become cylinders of radius diameter/2
        /// turned to pass through the wall. Square entries become slabs of side diameter. Both are
        /// moved to the same point given by offset and height.
        /// </summary>
        private static List<SmartSolidElement> CreateFrontOrificeSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (OrificeData od in drainageStructure.frontOrifices) {

                // isRound picks the cutter shape only. Both shapes use the same move, so switching
                // the flag keeps the opening in place.
                if (od.isRound == true) {
                    //round orifice solid,
                    SmartSolidElement roundOrificeSolid = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateCylinder(null, od.diameter / 2,
                            drainageStructure.FrontThickness);

                    // rotate the cylinder to point forward
                    Point3d startPoint = new Point3d();
                    startPoint.X = 0;
                    startPoint.Y = 0;
                    startPoint.Z = 0;
                    Point3d endPoint = new Point3d();
                    endPoint.X = 1;
                    endPoint.Y = 0;
                    endPoint.Z = 0;
                    // A quarter turn about a line along X from the origin, which carries the Z
                    // direction into the Y direction, through the front wall.
                    Transform3d rotation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromLineAndRotationAngle(startPoint, endPoint, Math.PI / 2);

                    // The rotation is applied before the move so the turn happens about the origin
                    // and does not swing the cylinder away from its target point.
                    roundOrificeSolid.Transform(rotation);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d frontOrificeMove = new Point3d();
                    // A positive offset moves a front orifice toward +X, the right side of the
                    // box.
                    frontOrificeMove.X = od.offset;
                    frontOrificeMove.Y = -drainageStructure.StructureLength / 2 + drainageStructure.FrontThickness / 2;
                    // height is the distance from the box top down to the bottom of the opening.
                    // For depth 6, height 4 and diameter 1, Z = 3 - 4 + 0.5 = -0.5, so a square
                    // opening spans Z -1 to 0, which is 2 to 3 after the lift.
                    frontOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(frontOrificeMove);
                    roundOrificeSolid.Transform(move);
                    outList.Add(roundOrificeSolid);
                } else {
                    // Square cutter: diameter across, FrontThickness through the wall, and
                    // diameter tall.
                    SmartSolidElement sqOrifice = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, od.diameter,
                                drainageStructure.FrontThickness, od.diameter);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d frontOrificeMove = new Point3d();
                    frontOrificeMove.X = od.offset;
                    frontOrificeMove.Y = -drainageStructure.StructureLength / 2 + drainageStructure.FrontThickness / 2;
                    frontOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(frontOrificeMove);
                    Transform3d subMove = move;
                    sqOrifice.Transform(subMove);
                    outList.Add(sqOrifice);
                }
            }

            return outList;
        }

        /// <summary>
        /// Same as the front orifices but on the +Y wall. The offset sign is reversed here.
        /// </summary>
        private static List<SmartSolidElement> CreateBackOrificeSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (OrificeData od in drainageStructure.backOrifices) {

                if (od.isRound == true) {
                    //round orifice solid,
                    SmartSolidElement roundOrificeSolid = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateCylinder(null, od.diameter / 2,
                            drainageStructure.BackThickness);

                    // rotate the cylinder to point forward
                    Point3d startPoint = new Point3d();
                    startPoint.X = 0;
                    startPoint.Y = 0;
                    startPoint.Z = 0;
                    Point3d endPoint = new Point3d();
                    endPoint.X = 1;
                    endPoint.Y = 0;
                    endPoint.Z = 0;
                    Transform3d rotation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromLineAndRotationAngle(startPoint, endPoint, Math.PI / 2);

                    roundOrificeSolid.Transform(rotation);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d BackOrificeMove = new Point3d();
                    // A positive offset moves a back orifice toward -X. For offset 1 the centre
                    // sits at X = -1.
                    BackOrificeMove.X = -od.offset;
                    BackOrificeMove.Y = drainageStructure.StructureLength / 2 - drainageStructure.BackThickness / 2;
                    BackOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(BackOrificeMove);
                    roundOrificeSolid.Transform(move);
                    outList.Add(roundOrificeSolid);
                } else {
                    SmartSolidElement sqOrifice = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, od.diameter,
                                drainageStructure.BackThickness, od.diameter);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d BackOrificeMove = new Point3d();
                    BackOrificeMove.X = -od.offset;
                    BackOrificeMove.Y = drainageStructure.StructureLength / 2 - drainageStructure.BackThickness / 2;
                    BackOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(BackOrificeMove);
                    Transform3d subMove = move;
                    sqOrifice.Transform(subMove);
                    outList.Add(sqOrifice);
                }
            }

            return outList;
        }

        /// <summary>
        /// Orifices in the -X wall. The cylinder is turned so that it passes through along X.
        /// </summary>
        private static List<SmartSolidElement> CreateLeftOrificeSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (OrificeData od in drainageStructure.leftOrifices) {

                if (od.isRound == true) {
                    //round orifice solid,
                    SmartSolidElement roundOrificeSolid = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateCylinder(null, od.diameter / 2,
                            drainageStructure.LeftThickness);

                    // rotate the cylinder to point forward
                    Point3d startPoint = new Point3d();
                    startPoint.X = 0;
                    startPoint.Y = 0;
                    startPoint.Z = 0;
                    Point3d endPoint = new Point3d();
                    endPoint.X = 0;
                    endPoint.Y = 1;
                    endPoint.Z = 0;
                    // A quarter turn about the Y axis, which carries the Z direction into the X
                    // direction, through the side wall.
                    Transform3d rotation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromLineAndRotationAngle(startPoint, endPoint, Math.PI / 2);

                    roundOrificeSolid.Transform(rotation);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d leftOrificeMove = new Point3d();
                    leftOrificeMove.X = -drainageStructure.StructureWidth / 2 + drainageStructure.LeftThickness / 2;
                    // A positive offset moves a left orifice toward -Y, the front.
                    leftOrificeMove.Y = -od.offset;
                    leftOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(leftOrificeMove);
                    roundOrificeSolid.Transform(move);
                    outList.Add(roundOrificeSolid);
                } else {
                    // Square cutter with LeftThickness along X and diameter along Y and Z.
                    SmartSolidElement sqOrifice = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, drainageStructure.LeftThickness,
                                od.diameter, od.diameter);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d leftOrificeMove = new Point3d();
                    leftOrificeMove.X = -drainageStructure.StructureWidth / 2 + drainageStructure.LeftThickness / 2;
                    leftOrificeMove.Y = -od.offset;
                    leftOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(leftOrificeMove);
                    Transform3d subMove = move;
                    sqOrifice.Transform(subMove);
                    outList.Add(sqOrifice);
                }
            }

            return outList;
        }

        /// <summary>
        /// Orifices in the +X wall, mirroring the left ones.
        /// </summary>
        private static List<SmartSolidElement> CreateRightOrificeSolids(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            List<SmartSolidElement> outList = new List<SmartSolidElement>();
            foreach (OrificeData od in drainageStructure.rightOrifices) {

                if (od.isRound == true) {
                    //round orifice solid,
                    SmartSolidElement roundOrificeSolid = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateCylinder(null, od.diameter / 2,
                            drainageStructure.RightThickness);

                    // rotate the cylinder to point forward
                    Point3d startPoint = new Point3d();
                    startPoint.X = 0;
                    startPoint.Y = 0;
                    startPoint.Z = 0;
                    Point3d endPoint = new Point3d();
                    endPoint.X = 0;
                    endPoint.Y = 1;
                    endPoint.Z = 0;
                    Transform3d rotation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromLineAndRotationAngle(startPoint, endPoint, Math.PI / 2);

                    roundOrificeSolid.Transform(rotation);

                    // move such that weir is taller and moves into the wall from inside
                    Point3d rightOrificeMove = new Point3d();
                    rightOrificeMove.X = drainageStructure.StructureWidth / 2 - drainageStructure.RightThickness / 2;
                    // A positive offset moves a right orifice toward +Y, the back, the opposite
                    // sign from the left wall.
                    rightOrificeMove.Y = od.offset;
                    rightOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(rightOrificeMove);
                    roundOrificeSolid.Transform(move);
                    outList.Add(roundOrificeSolid);
                } else {
                    // Square cutter with RightThickness along X and diameter along Y and Z.
                    SmartSolidElement sqOrifice =
                        Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, drainageStructure.RightThickness,
                            od.diameter, od.diameter);

                    // move such that orifice is taller and moves into the wall from inside
                    Point3d rightOrificeMove = new Point3d();
                    rightOrificeMove.X = drainageStructure.StructureWidth / 2 - drainageStructure.RightThickness / 2;
                    rightOrificeMove.Y = od.offset;
                    rightOrificeMove.Z = drainageStructure.StructureDepth / 2 - od.height + od.diameter / 2;

                    Transform3d move = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(rightOrificeMove);
                    Transform3d subMove = move;
                    sqOrifice.Transform(subMove);
                    outList.Add(sqOrifice);
                }
            }

            return outList;
        }

        /// <summary>
        /// Builds the front skimmer as a U of plates and adds it to the model directly, in final
        /// coordinates. An outer slab is hollowed by a smaller slab pushed toward the structure,
        /// leaving side plates and an outer end plate, open top and bottom.
        /// </summary>
        private static SmartSolidElement CreateFrontSkimmerSolid(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            // assumes skimmer overlaps the structure by the default value
            //  3D solid dimensions
            double thickerDistance = drainageStructure.StructureWidth + 2 * drainageStructure.FrontSkimmerThickness;
            // Used as the X size of the hollowing slab, so the side plates stand just outside the
            // box sides.
            double structureWidth = drainageStructure.StructureWidth;
            double skimmerLength = drainageStructure.FrontSkimmerLength;
            // The hollowing slab is one thickness shorter in Y so that one end plate of that
            // thickness is left.
            double skimmerLengthS = skimmerLength - drainageStructure.FrontSkimmerThickness;
            double skimmerDepth = drainageStructure.FrontSkimmerDepth;

            // For width 4, thickness 0.5, length 2 and depth 1, the outer slab is 5 by 2 by 1.
            SmartSolidElement skimmerFront = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, thickerDistance, skimmerLength, skimmerDepth);
            // The hollow is 4 by 1.5 by 1. Its depth equals the outer depth, so it cuts the full
            // height.
            SmartSolidElement skimmerSub = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, structureWidth, skimmerLengthS, skimmerDepth);

            Point3d structoffset = new Point3d();
            structoffset.X = 0;
            // Pushes the hollow half a thickness toward +Y. It then spans Y -0.5 to 1 against the
            // outer slab's -1 to 1, leaving the end plate on the -Y side, away from the box, and
            // the +Y end open.
            structoffset.Y = drainageStructure.FrontSkimmerThickness / 2;
            structoffset.Z = 0;
            Transform3d tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement skimmsub = skimmerSub;
            Transform3d subMove = tstructoffset;
            skimmsub.Transform(subMove);

            // The result of the subtraction replaces the outer slab.
            skimmerFront = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(skimmerFront, skimmerSub);

            // move skimmer top to z= 0 and structure length  as per County Standards
            structoffset = new Point3d();
            structoffset.X = 0;

            // in Front of rectangular structure
            structoffset.Y = -drainageStructure.StructureLength / 2 - drainageStructure.FrontSkimmerLength / 2 + drainageStructure.FrontSkimmerOverlap;
            // Top of the skimmer level with the top of the lifted box. For depth 6 and skimmer
            // depth 1 the centre is at Z 5.5. In Y the centre is -3 - 1 + 0.25 = -3.75, so the
            // solid spans -4.75 to -2.75, matching the 2D lines.
            structoffset.Z = drainageStructure.StructureDepth - drainageStructure.FrontSkimmerDepth / 2;

            // move such that weir is taller and moves into the wall from inside
            tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement sFront = skimmerFront;
            subMove = tstructoffset;
            // The move changes the solid in place, so the element added and returned below is the
            // moved one.
            sFront.Transform(subMove);
            // Added here inside the helper, which is why Create3DCell does not add the returned
            // skimmer again.
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerFront);

            return skimmerFront;
        }

        /// <summary>
        /// Mirror of the front skimmer on the +Y side. The end plate ends up at +Y, away from the
        /// back face.
        /// </summary>
        private static SmartSolidElement CreateBackSkimmerSolid(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            // assumes skimmer overlaps the structure by the default value
            //  3D solid dimensions
            double thickerDistance = drainageStructure.StructureWidth + 2 * drainageStructure.BackSkimmerThickness;
            double structureWidth = drainageStructure.StructureWidth;
            double skimmerLength = drainageStructure.BackSkimmerLength;
            double skimmerLengthS = skimmerLength - drainageStructure.BackSkimmerThickness;
            double skimmerDepth = drainageStructure.BackSkimmerDepth;

            SmartSolidElement skimmerBack = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, thickerDistance, skimmerLength, skimmerDepth);
            SmartSolidElement skimmerSub = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, structureWidth, skimmerLengthS, skimmerDepth);

            Point3d structoffset = new Point3d();
            structoffset.X = 0;
            // The hollow is pushed toward -Y, so the +Y end keeps its plate and the -Y end, toward
            // the box, is open.
            structoffset.Y = -drainageStructure.BackSkimmerThickness / 2;
            structoffset.Z = 0;
            Transform3d tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement skimmsub = skimmerSub;
            Transform3d subMove = tstructoffset;
            skimmsub.Transform(subMove);

            skimmerBack = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(skimmerBack, skimmerSub);

            // move skimmer top to z= 0 and structure length  as per County Standards
            structoffset = new Point3d();
            structoffset.X = 0;

            // in Back of rectangular structure
            structoffset.Y = drainageStructure.StructureLength / 2 + drainageStructure.BackSkimmerLength / 2 - drainageStructure.BackSkimmerOverlap;
            // In Y the centre is 3 + 1 - 0.25 = 3.75 in the front example's values, so the solid
            // spans 2.75 to 4.75, reaching the overlap back over the back wall.
            structoffset.Z = drainageStructure.StructureDepth - drainageStructure.BackSkimmerDepth / 2;

            // move such that weir is taller and moves into the wall from inside
            tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement sFront = skimmerBack;
            subMove = tstructoffset;
            sFront.Transform(subMove);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerBack);

            return skimmerBack;
        }

        /// <summary>
        /// Left skimmer as a U reaching toward -X. Its plates run along Y, so the slab sizes are
        /// swapped compared with the front version and the box length takes the place of its width.
        /// </summary>
        private static SmartSolidElement CreateLeftSkimmerSolid(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            // assumes skimmer overlaps the structure by the default value
            //  3D solid dimensions
            double thickerDistance = drainageStructure.StructureLength + 2 * drainageStructure.LeftSkimmerThickness;
            double structureLength = drainageStructure.StructureLength;
            double skimmerLength = drainageStructure.LeftSkimmerLength;
            double skimmerLengthS = skimmerLength - drainageStructure.LeftSkimmerThickness;
            double skimmerDepth = drainageStructure.LeftSkimmerDepth;

            // For length 6, thickness 0.5, skimmer length 2 and depth 1, the outer slab is 2 by 7
            // by 1.
            SmartSolidElement skimmerLeft = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, skimmerLength, thickerDistance, skimmerDepth);
            SmartSolidElement skimmerSub = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, skimmerLengthS, structureLength, skimmerDepth);

            Point3d structoffset = new Point3d();
            // The hollow moves half a thickness toward +X, leaving the end plate on the -X, outer
            // side. The hollow spans X -0.5 to 1 inside the outer -1 to 1.
            structoffset.X = drainageStructure.LeftSkimmerThickness / 2;
            structoffset.Y = 0;
            structoffset.Z = 0;
            Transform3d tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement skimmsub = skimmerSub;
            Transform3d subMove = tstructoffset;
            skimmsub.Transform(subMove);

            skimmerLeft = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(skimmerLeft, skimmerSub);

            // move skimmer to the top of the structure
            structoffset = new Point3d();

            // x value is based on weirleft from the border of rectangular structure
            structoffset.X = -drainageStructure.StructureWidth / 2 - drainageStructure.LeftSkimmerLength / 2 + drainageStructure.LeftSkimmerOverlap;

            // move to middle of rectangular structure
            structoffset.Y = 0;
            // Top level with the lifted box top. In X the centre is -2 - 1 + 0.25 = -2.75 for
            // width 4, so the solid spans -3.75 to -1.75, matching the 2D lines.
            structoffset.Z = drainageStructure.StructureDepth - drainageStructure.LeftSkimmerDepth / 2;

            // move such that weir is taller and moves into the wall from inside
            tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement sLeft = skimmerLeft;
            subMove = tstructoffset;
            sLeft.Transform(subMove);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerLeft);

            return skimmerLeft;
        }

        /// <summary>
        /// Right skimmer, mirroring the left one, reaching toward +X.
        /// </summary>
        private static SmartSolidElement CreateRightSkimmerSolid(DrainageStructure drainageStructure, SmartSolidElement templateSolid) {
            // assumes skimmer overlaps the structure by the default value
            //  3D solid dimensions
            double thickerDistance = drainageStructure.StructureLength + 2 * drainageStructure.RightSkimmerThickness;
            double structureLength = drainageStructure.StructureLength;
            double skimmerLength = drainageStructure.RightSkimmerLength;
            double skimmerLengthS = skimmerLength - drainageStructure.RightSkimmerThickness;
            double skimmerDepth = drainageStructure.RightSkimmerDepth;

            // Same slab sizes as the left skimmer: skimmer length along X, box length plus two
            // thicknesses along Y.
            SmartSolidElement skimmerRight = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, skimmerLength, thickerDistance, skimmerDepth);
            SmartSolidElement skimmerSub = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(templateSolid, skimmerLengthS, structureLength, skimmerDepth);

            Point3d structoffset = new Point3d();
            // The hollow moves toward -X, so the +X, outer end keeps its plate and the end at the
            // box is open.
            structoffset.X = -drainageStructure.RightSkimmerThickness / 2;
            structoffset.Y = 0;
            structoffset.Z = 0;
            Transform3d tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement skimmsub = skimmerSub;
            Transform3d subMove = tstructoffset;
            skimmsub.Transform(subMove);

            skimmerRight = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.SolidSubtract(skimmerRight, skimmerSub);

            // move skimmer to the top of the structure        
            structoffset = new Point3d();

            // x value is based on weirleft from the border of rectangular structure          
            structoffset.X = drainageStructure.StructureWidth / 2 + drainageStructure.RightSkimmerLength / 2 - drainageStructure.RightSkimmerOverlap;

            // move to middle of rectangular structure
            structoffset.Y = 0;
            // The X centre is 2 + 1 - 0.25 = 2.75 for width 4 in the example, so the solid spans
            // 1.75 to 3.75.
            structoffset.Z = drainageStructure.StructureDepth - drainageStructure.RightSkimmerDepth / 2;

            // move such that weir is taller and moves into the wall from inside
            tstructoffset = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.Transform3dFromPoint3d(structoffset);
            SmartSolidElement sRight = skimmerRight;
            subMove = tstructoffset;
            sRight.Transform(subMove);
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.AddElement(skimmerRight);

            return skimmerRight;
        }

        /// <summary>
        /// Unit slab that every CreateSlab call here receives as its template. It carries the
        /// Structure3DLevelName level and ByLevel color, style and weight to each solid made from
        /// it.
        /// </summary>
        private static SmartSolidElement CreateTemplateSolidElement(SymbologySettings symbology) {
            // my best attempt to follow rule to create element and assign proper symbology, actually no clue if Level needs to be set before or after non-
            // defaults for style, weight or color, but this order seems to work
            // star by creating a unit box, then alter when placing it in the code.

            SmartSolidElement templateSolid = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.SmartSolid.CreateSlab(null, 1, 1, 1);
            // The level is found by name in the active design file. The ByLevel settings below
            // then take their look from that level.
            templateSolid.Level = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(symbology.Structure3DLevelName, null);
            templateSolid.Color = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ByLevelColor();
            templateSolid.LineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ByLevelLineStyle();
            templateSolid.LineWeight = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ByLevelLineWeight();
            return templateSolid;
        }

        /// <summary>
        /// A one-unit diagonal line with the anchor-line level, color, line style and weight taken
        /// from the symbology settings.
        /// </summary>
        private static LineElement CreateTemplateElement(SymbologySettings symbology) {
            Point3d point1 = new Point3d();
            point1.X = 0;
            point1.Y = 0;
            point1.Z = 0;
            Point3d point2 = new Point3d();
            point2.X = 1;
            point2.Y = 1;
            point2.Z = 0;
            // Its end points only give the line a length. The element is passed to Create2DCell as
            // its template argument.
            LineElement lineElement = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref point1, ref point2);
            Bentley.Interop.MicroStationDGN.Level anchorLevel = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(symbology.AnchorLineLevelName);
            lineElement.Level = anchorLevel;
            lineElement.Color = symbology.AnchorLineColor;
            Bentley.Interop.MicroStationDGN.LineStyle anchorLineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.LineStyles.Find(symbology.AnchorLineStyle);
            lineElement.LineStyle = anchorLineStyle;
            lineElement.LineWeight = symbology.AnchorLineWeight;
            return lineElement;
        }

        /// <summary>
        /// Makes a line from the origin along +Y for the given length with the anchor symbology.
        /// For length 6 it runs from (0,0) to (0,6).
        /// </summary>
        private static LineElement CreateAnchorLine(double length, SymbologySettings symbology) {
            Point3d startPoint = new Point3d();
            startPoint.X = 0;
            startPoint.Y = 0;
            Point3d endPoint = new Point3d();
            endPoint.X = 0;
            // Z is left at its default 0 on both ends, so in the 3D cell the anchor lies at the
            // bottom of the lifted box.
            endPoint.Y = length;
            LineElement anchorLine = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startPoint, ref endPoint);
            Bentley.Interop.MicroStationDGN.Level anchorLevel = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(symbology.AnchorLineLevelName);
            anchorLine.Level = anchorLevel;
            anchorLine.Color = symbology.AnchorLineColor;
            Bentley.Interop.MicroStationDGN.LineStyle anchorLineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.LineStyles.Find(symbology.AnchorLineStyle);
            anchorLine.LineStyle = anchorLineStyle;
            anchorLine.LineWeight = symbology.AnchorLineWeight;

            //    must set lines to class = construction element to exclude them from snaps when downstream cells  and 3D designs are inserted
            anchorLine.Class = MsdElementClass.Construction;

            return anchorLine;
        }

        /// <summary>
        /// Makes a zero-length line, a point mark, at (0, 0, height) with the elevation-point
        /// symbology.
        /// </summary>
        private static LineElement CreateElevationPoint(double height, SymbologySettings symbology) {
            Point3d[] vertices = new Point3d[2];

            Point3d startPoint = new Point3d();
            startPoint.X = 0;
            startPoint.Y = 0;
            // Both ends share the height. In Create3DCell this is StructureDepth, the top of the
            // box once it has been lifted.
            startPoint.Z = height;
            Point3d endPoint = new Point3d();
            endPoint.X = 0;
            endPoint.Y = 0;
            endPoint.Z = height;
            LineElement elevationPoint = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startPoint, ref endPoint);
            Bentley.Interop.MicroStationDGN.Level elevationPointLevel = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(symbology.ElevationPointLevelName);
            elevationPoint.Level = elevationPointLevel;
            elevationPoint.Color = symbology.ElevationPointColor;
            Bentley.Interop.MicroStationDGN.LineStyle elevationPointLineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.LineStyles.Find(symbology.ElevationPointLineStyle);
            elevationPoint.LineStyle = elevationPointLineStyle;
            elevationPoint.LineWeight = symbology.ElevationPointWeight;

            //    must set lines to class  construction element to exclude them from snaps when downstream cells are inserted
            elevationPoint.Class = MsdElementClass.Construction;

            return elevationPoint;
        }

        /// <summary>
        /// Makes a zero-length line at the origin with the bottom-anchor symbology, marking the
        /// bottom centre of the lifted 3D box.
        /// </summary>
        private static LineElement CreateBottomAnchorPoint(SymbologySettings symbology) {
            Point3d[] vertices = new Point3d[2];

            Point3d startPoint = new Point3d();
            startPoint.X = 0;
            startPoint.Y = 0;
            Point3d endPoint = new Point3d();
            endPoint.X = 0;
            endPoint.Y = 0;
            // Start and end are the same point, giving a point-like element that can be snapped
            // to. Its Z is 0 by default.
            LineElement bottomAnchorPoint = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startPoint, ref endPoint);
            Bentley.Interop.MicroStationDGN.Level bottomAnchorPointLevel = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(symbology.BottomAnchorPointLevelName);
            bottomAnchorPoint.Level = bottomAnchorPointLevel;
            bottomAnchorPoint.Color = symbology.BottomAnchorPointColor;
            Bentley.Interop.MicroStationDGN.LineStyle bottomAnchorPointLineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.LineStyles.Find(symbology.BottomAnchorPointLineStyle);
            bottomAnchorPoint.LineStyle = bottomAnchorPointLineStyle;
            bottomAnchorPoint.LineWeight = symbology.BottomAnchorPointWeight;

            //    must set lines to class  construction element to exclude them from snaps when downstream cells are inserted
            bottomAnchorPoint.Class = MsdElementClass.Construction;

            return bottomAnchorPoint;
        }

        /// <summary>
        /// Makes a zero-length line at the origin with the insertion-anchor symbology. It is used
        /// only in the 2D cell.
        /// </summary>
        private static LineElement CreateInsertionPoint(SymbologySettings symbology) {
            Point3d[] vertices = new Point3d[2];

            Point3d startPoint = new Point3d();
            startPoint.X = 0;
            startPoint.Y = 0;
            Point3d endPoint = new Point3d();
            endPoint.X = 0;
            endPoint.Y = 0;
            LineElement insertionPoint = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref startPoint, ref endPoint);
            Bentley.Interop.MicroStationDGN.Level insertionPointLevel = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Levels.Find(symbology.InsertionAnchorPointLevelName);
            insertionPoint.Level = insertionPointLevel;
            insertionPoint.Color = symbology.InsertionAnchorPointColor;
            Bentley.Interop.MicroStationDGN.LineStyle insertionPointLineStyle = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.LineStyles.Find(symbology.InsertionAnchorPointLineStyle);
            insertionPoint.LineStyle = insertionPointLineStyle;
            insertionPoint.LineWeight = symbology.InsertionAnchorPointWeight;

            //    must set lines to class  construction element to exclude them from snaps when downstream cells are inserted
            insertionPoint.Class = MsdElementClass.Construction;

            return insertionPoint;
        }

        /// <summary>
        /// Returns true when any model in the active design file has this name, compared without
        /// case, so "Inlet_3D" matches "INLET_3D". It returns false when the file has no models.
        /// </summary>
        private static bool DoesModelnameExist(string modelname) {
            // cant have 2d and 3d cells named the same , need 3d model to exist

            DesignFile currentDGN = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile;

            foreach (ModelReference modelRefer in currentDGN.Models) {
                // Both sides are lowercased on each pass, which is what makes the comparison
                // ignore case.
                if (modelRefer.Name.ToLower() == modelname.ToLower()) {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Adds a normal 3D model, seeded from the file's default model, marks it as a graphic cell
        /// and activates it. It returns false after showing the error when any of these steps
        /// throws.
        /// </summary>
        private static bool CreateNew3DModel(string modelname, string description) {
            try {
                DesignFile currentDGN = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile;
                ModelReference modelRefer;

                // last parmater is 3d dimensions boolean..., other options are 'MsdCellType.GraphicsCell' or 'MsdCellType.DrawingCell'
                modelRefer = currentDGN.Models.Add(Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.DefaultModelReference, modelname, description,
                    MsdModelType.Normal, true);
                // The model type is set again after Add, in addition to the value passed to Add.
                modelRefer.Type = MsdModelType.Normal;
                // Marking the model as a graphic cell lets it be placed as a cell from the
                // library.
                modelRefer.CellType = MsdCellType.Graphic;
                // Activation is required because the drawing code adds elements through
                // ActiveModelReference, not through the model reference returned here.
                modelRefer.Activate();
                return true;
            } catch (Exception e) {
                MessageBox.Show("Exception: " + e.Message + "\r\nWhen trying to create model: " + modelname);
                return false;
            }
        }

        /// <summary>
        /// Same steps as CreateNew3DModel, except that false is passed for the 3D flag, so the new
        /// model is 2D.
        /// </summary>
        private static bool CreateNew2DModel(string modelname, string description) {
            try {
                DesignFile currentDGN = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile;
                ModelReference modelRefer;
                // The seed is the file's default model, the same as for the 3D model. Only the
                // final flag differs.
                modelRefer = currentDGN.Models.Add(Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.DefaultModelReference, modelname, description,
                        MsdModelType.Normal, false);
                modelRefer.Type = MsdModelType.Normal;
                modelRefer.CellType = MsdCellType.Graphic;
                // Activates the new 2D model, so that Create2DCell and its helpers add their lines
                // into it.
                modelRefer.Activate();
                return true;
            } catch (Exception e) {
                // On failure this shows the exception text with the model name and returns false,
                // and Create2DCell then draws nothing.
                MessageBox.Show("Exception: " + e.Message + "\r\nWhen trying to create model: " + modelname );
                return false;
            }
        }
    }
}
