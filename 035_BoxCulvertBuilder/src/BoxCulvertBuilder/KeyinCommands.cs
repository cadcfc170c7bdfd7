/*
 * Builds a box culvert as solid elements in the active MicroStation 3D model, using a data file
 * chosen in a form. ShowDialog confirms with the user, reads the file and checks it. DrawBox then
 * makes one slab around all barrels, subtracts a chamfered opening for each barrel, tilts the slab
 * by the slope, trims both ends by their skews and adds it. The finished barrel then goes to the
 * headwall and cutoff wall builders, which place their walls against it. All geometry shares one
 * frame: the barrel is centred on the origin, with width along X, height along Z, and length along
 * Y, the left end at +Y and the right end at −Y. Temporary cutting solids are added to the model,
 * subtracted and then removed.
 */
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using System;
using System.Collections.Generic;
using System.Security.Permissions;
using System.Windows.Forms;


namespace BoxCulvertBuilder
{
    /// <summary>
    /// Static keyin target and geometry routines with no fields; each method works only on its
    /// arguments and on the active model reached through Utilities.ComApp.
    /// </summary>
    class KeyinCommands
    {
        /// <summary>
        /// Keyin entry point; the unparsed argument is not read. Each stage must succeed before the
        /// next runs: the notice must be answered Yes, formMain must close with OK, and the active
        /// model must be 3D. If any stage fails, the method returns without drawing, and a 2D model
        /// gets no message.
        /// </summary>
        public static void ShowDialog(string unparsed)
        {
            if (System.Windows.Forms.MessageBox.Show("This program is a tech preview of a work in progress, results are not guaranteed\r\nWould you like to proceed?", "NOTICE", MessageBoxButtons.YesNo) == DialogResult.Yes) 
            { 
                formMain testForm = new formMain();

                if (testForm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    if (Utilities.ComApp.ActiveModelReference.Is3D)
                    {
                        // The file named in the form's text box is parsed. A null barrelData is
                        // reported as incomplete data and nothing is drawn, because every later
                        // step reads barrel dimensions.
                        BoxCulvertData boxCulvertData = BoxCulvertData.ReadBoxCulvertDataFile(testForm.textBoxFilename.Text);
                        if (boxCulvertData.barrelData != null)
                        {
                            // All seven parts must be valid to draw at once: the barrel, two
                            // head/cutoff walls and four wing walls. Otherwise the validation form
                            // shows each part's status, and pressing OK still draws. In that case
                            // the head and cutoff builders skip any end whose ValidData is false.
                            if (boxCulvertData.barrelData.ValidData && boxCulvertData.LeftHeadCutoffWallData.ValidData && boxCulvertData.LeftBeginWingWallData.ValidData && boxCulvertData.LeftEndWingWallData.ValidData && boxCulvertData.RightHeadCutoffWallData.ValidData && boxCulvertData.RightBeginWingWallData.ValidData && boxCulvertData.RightEndWingWallData.ValidData)
                            {
                                // draw the box
                                DrawBox(boxCulvertData);
                            }
                            else
                            {

                                formDataValidation formDataValidation = new formDataValidation();
                                formDataValidation.SetControlStatus(boxCulvertData);
                                if (formDataValidation.ShowDialog() == DialogResult.OK)
                                {
                                    // draw the box
                                    DrawBox(boxCulvertData);
                                }
                            }
                            
                        }
                        else
                        {
                            MessageBox.Show("Incomplete Box data encountered\r\nApplication Existing", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Reads every part's ValidData flag into locals and shows an error box when the barrel's
        /// flag is false.
        /// </summary>
        private static bool IsDataValid(BoxCulvertData boxCulvertData)
        {
            bool status = false;
            bool barrelStatus = boxCulvertData.barrelData.ValidData;
            bool leftHeadWallStatus = boxCulvertData.LeftHeadCutoffWallData.ValidData;
            bool rightHeadWallStatus = boxCulvertData.RightHeadCutoffWallData.ValidData;
            bool leftBeginWingWallStatus = boxCulvertData.LeftBeginWingWallData.ValidData;
            bool leftEndWingWallStatus = boxCulvertData.LeftEndWingWallData.ValidData;
            bool rightBeginWingWallStatus = boxCulvertData.RightBeginWingWallData.ValidData;
            bool rightEndWingWallStatus = boxCulvertData.RightEndWingWallData.ValidData;

            if (!barrelStatus)
            {
                MessageBox.Show("Incomplete Barrel data, application will stop", "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            return status;
        }

        /// <summary>
        /// Order matters here. The openings are cut while the slab is level and centred. The slope
        /// rotation then tilts slab and openings together about the origin. The skew cutters come
        /// afterwards, so the end planes stay vertical. The head and cutoff walls come last because
        /// they are placed against, or subtract, the finished barrel.
        /// </summary>
        public static void DrawBox(BoxCulvertData boxCulvertData)
        {
            double totalBarrelWidth = boxCulvertData.barrelData.BarrelWidth + boxCulvertData.barrelData.BarrelThicknessSide * 2.0;
            // Outer width across all barrels: the openings, two outer walls, and one internal wall
            // between each pair. Example: 2 barrels 10 wide, sides 1, internal 0.8 give 2×10 + 2×1
            // + 1×0.8 = 22.8.
            double totalBarrelWidthAllBarrels = boxCulvertData.barrelData.NumberOfBarrels * boxCulvertData.barrelData.BarrelWidth + boxCulvertData.barrelData.BarrelThicknessSide * 2.0 + (boxCulvertData.barrelData.NumberOfBarrels - 1.0) * boxCulvertData.barrelData.BarrelThicknessInternal;
            // Outer height is the opening plus the top and bottom slabs, e.g. 8 + 1 + 1.2 = 10.2.
            double totalBarrelHeight = boxCulvertData.barrelData.BarrelThicknessTop + boxCulvertData.barrelData.BarrelThicknessBottom + boxCulvertData.barrelData.BarrelHeight;

            // Extra length a skewed end reaches past the centreline end at the box's outer edge:
            // half the width times tan(skew). For width 22.8 and 30°, 11.4 × 0.577 ≈ 6.58. A zero
            // skew keeps 0.
            double leftSkewLength = 0.0;
            if (boxCulvertData.barrelData.LeftSkew != 0)
                leftSkewLength = totalBarrelWidthAllBarrels / 2.0 * Math.Tan(ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew));

            double rightSkewLength = 0.0;
            if (boxCulvertData.barrelData.RightSkew != 0)
                rightSkewLength = totalBarrelWidthAllBarrels / 2.0 * Math.Tan(ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew));

            // Slope is a percentage. The adjustment is the rise over a run equal to the box
            // height, e.g. 2% of 10.2 = 0.204, and it only pads the slab length.
            double slopeAdjustment = 0.0;
            if (boxCulvertData.barrelData.Slope != 0)
            {
                slopeAdjustment = CalculateDeltaFromSlopeRun(boxCulvertData.barrelData.Slope, totalBarrelHeight);
            }
            // The uncut slab is 1.5 times the padded length so it still reaches past both skewed
            // ends after tilting; RemoveSkews trims it back. Made without a template, it is
            // centred on the origin, as every placement offset in this class assumes.
            SmartSolidElement boxCulvertBoundarySolid =
                Utilities.ComApp.SmartSolid.CreateSlab(null,
                    totalBarrelWidthAllBarrels,
                (boxCulvertData.barrelData.LengthCLCulvert + leftSkewLength + rightSkewLength + slopeAdjustment * 2.0) * 1.5,
                    totalBarrelHeight);

            // Openings are cut before the slope rotation, in the level frame where each barrel's
            // offset is a plain X and Z shift.
            boxCulvertBoundarySolid = RemoveVoidsFromBarrel(boxCulvertData, boxCulvertBoundarySolid, leftSkewLength, rightSkewLength, slopeAdjustment);
            Point3d origin;
            origin.X = 0.0;
            origin.Y = 0.0;
            origin.Z = 0.0;
            // Rotation about the X axis by atan(slope/100) lifts the +Y (left) end and lowers the
            // −Y end, matching the rise signs used by the wall builders. A zero slope leaves the
            // solid unchanged.
            boxCulvertBoundarySolid.Rotate(ref origin, ConvertSlopeToRadians(boxCulvertData.barrelData.Slope), 0.0, 0.0);

            // The all-barrel width is passed because RemoveSkews sizes its cutters from it.
            boxCulvertBoundarySolid = RemoveSkews(boxCulvertData, boxCulvertBoundarySolid, totalBarrelWidthAllBarrels, leftSkewLength, rightSkewLength);
            // Only the finished barrel is added here. CreateHeadWall still uses this element
            // afterwards as a subtraction tool.
            Utilities.ComApp.ActiveModelReference.AddElement(boxCulvertBoundarySolid);

            CreateHeadWall(boxCulvertData, totalBarrelWidthAllBarrels, totalBarrelHeight, boxCulvertBoundarySolid);
            CreateCutoffWall(boxCulvertData, totalBarrelWidthAllBarrels, totalBarrelHeight, boxCulvertBoundarySolid);
            
            
        }

        /// <summary>
        /// Cuts one opening per barrel through the boundary slab and returns the cut solid. Each
        /// opening is a BarrelWidth × voidLength × BarrelHeight slab with its four long edges
        /// trimmed by CreateBarrelChamfer. It is then shifted sideways to its barrel's centre, and
        /// vertically so the top and bottom walls get their own thicknesses. A NumberOfBarrels
        /// below 1 cuts nothing.
        /// </summary>
        public static Bentley.Interop.MicroStationDGN.SmartSolidElement RemoveVoidsFromBarrel(BoxCulvertData boxCulvertData, Bentley.Interop.MicroStationDGN.SmartSolidElement boxCulvertBoundarySolid, double leftSkewLength, double rightSkewLength, double slopeAdjustment)
        {
            double totalBarrelWidthAllBarrels = boxCulvertData.barrelData.NumberOfBarrels * boxCulvertData.barrelData.BarrelWidth + boxCulvertData.barrelData.BarrelThicknessSide * 2.0 + (boxCulvertData.barrelData.NumberOfBarrels - 1.0) * boxCulvertData.barrelData.BarrelThicknessInternal;
            double beginingBarrelVoidLocation = -totalBarrelWidthAllBarrels / 2.0;
            // X centre of the first opening: the box's −X face plus one side wall and half an
            // opening. With width 22.8, barrels 10 and sides 1: −11.4 + 5 + 1 = −5.4.
            double adjustBarrelInternalVoid = beginingBarrelVoidLocation + (boxCulvertData.barrelData.BarrelWidth / 2.0 + boxCulvertData.barrelData.BarrelThicknessSide);
            
            List<SmartSolidElement> barrelVoids = new List<SmartSolidElement>();
            
            for (int barrelNumber = 1; barrelNumber <= boxCulvertData.barrelData.NumberOfBarrels; barrelNumber++)
                {
                    // Five times the padded length, so each opening passes right through the 1.5×
                    // boundary slab at both ends.
                    double voidLength = (boxCulvertData.barrelData.LengthCLCulvert + leftSkewLength + 2.0 + rightSkewLength + 2.0 + slopeAdjustment) * 5.0;
                    SmartSolidElement barrelVoid =
                        Utilities.ComApp.SmartSolid.CreateSlab(null, boxCulvertData.barrelData.BarrelWidth,
                            voidLength, boxCulvertData.barrelData.BarrelHeight);


                    Point3d topRightOrigin;
                    topRightOrigin.X = 0;
                    topRightOrigin.Y = 0;
                    topRightOrigin.Z = boxCulvertData.barrelData.BarrelHeight;



                    // Chamfer cutters are built in the opening's own frame, centred on the origin.
                    // They must therefore be subtracted before the opening is moved, or they would
                    // sit at the wrong corners.
                    SmartSolidElement topRightChamfer = CreateBarrelChamfer(boxCulvertData, voidLength, LocationPoint.TopRight);
                    SmartSolidElement bottomRightChamfer = CreateBarrelChamfer(boxCulvertData, voidLength, LocationPoint.BottomRight);
                    SmartSolidElement bottomLeftChamfer = CreateBarrelChamfer(boxCulvertData, voidLength, LocationPoint.BottomLeft);
                    SmartSolidElement topLeftchamfer = CreateBarrelChamfer(boxCulvertData, voidLength, LocationPoint.TopLeft);

                    barrelVoid = Utilities.ComApp.SmartSolid.SolidSubtract(barrelVoid, topRightChamfer);
                    barrelVoid = Utilities.ComApp.SmartSolid.SolidSubtract(barrelVoid, topLeftchamfer);
                    barrelVoid = Utilities.ComApp.SmartSolid.SolidSubtract(barrelVoid, bottomRightChamfer);
                    barrelVoid = Utilities.ComApp.SmartSolid.SolidSubtract(barrelVoid, bottomLeftChamfer);




                    // Each later barrel steps one opening plus one internal wall: −5.4 + 10 + 0.8
                    // = 5.4 for the second. This keeps the openings symmetric about X = 0 for any
                    // count.
                    if (barrelNumber != 1)
                    {
                        adjustBarrelInternalVoid += boxCulvertData.barrelData.BarrelWidth + boxCulvertData.barrelData.BarrelThicknessInternal;
                    }
                    Point3d voidTranslocationDistance;
                    voidTranslocationDistance.X = adjustBarrelInternalVoid;
                    voidTranslocationDistance.Y = 0;
                    // Shift by (bottom − top)/2. With height 10.2, bottom 1.2 and top 1, the
                    // opening spans −3.9 to 4.1 inside a box from −5.1 to 5.1. That leaves walls
                    // of exactly 1.2 and 1.
                    voidTranslocationDistance.Z = (boxCulvertData.barrelData.BarrelThicknessBottom - boxCulvertData.barrelData.BarrelThicknessTop) / 2.0;
                    barrelVoid.Transform(Utilities.ComApp.Transform3dFromPoint3d(ref voidTranslocationDistance));



                    // The opening is added before the subtraction and removed after it, so it is
                    // not left in the model. Each pass subtracts from the result of the previous
                    // pass.
                    Utilities.ComApp.ActiveModelReference.AddElement(barrelVoid);
                    barrelVoids.Add(barrelVoid);
                    boxCulvertBoundarySolid = Utilities.ComApp.SmartSolid.SolidSubtract(boxCulvertBoundarySolid, barrelVoid);

                    Utilities.ComApp.ActiveModelReference.RemoveElement(barrelVoid);

                
            }

            return boxCulvertBoundarySolid;
        }

        /// <summary>
        /// Trims both ends of the tilted barrel to their skewed end planes and returns the trimmed
        /// solid. It subtracts one large cutter per end, left at +Y and right at −Y. A zero skew
        /// still trims, leaving a square end at ±LengthCLCulvert/2.
        /// </summary>
        public static SmartSolidElement RemoveSkews(BoxCulvertData boxCulvertData, SmartSolidElement boxCulvertBoundarySolid, double totalBarrelWidth, double leftSkewLength, double rightSkewLength)
        {
            Point3d translocationDistance;

            translocationDistance.X = 0.0;
            translocationDistance.Y = 0.0;
            translocationDistance.Z = 0.0;

            Transform3d translation;
            translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);

            // left skew
            double voidWidth = totalBarrelWidth * 4.0;
            // Each cutter is a square four times the box width and twice the opening height, plus
            // the slope's rise over its reach, so it covers the tilted ends. It is
            // placed just beyond one end of the centreline length, then turned about the
            // centreline end point by that end's skew. Its inner face becomes the skewed end
            // plane.
            double skewVoidHeight = boxCulvertData.barrelData.BarrelHeight * 2.0 + (boxCulvertData.barrelData.LengthCLCulvert + voidWidth * 4.0) * Math.Abs(Math.Tan(ConvertSlopeToRadians(boxCulvertData.barrelData.Slope)));
            SmartSolidElement leftSkewVoidSolid = Utilities.ComApp.SmartSolid.CreateSlab(null, voidWidth, voidWidth, skewVoidHeight);
            translocationDistance.X = 0.0;
            // Centring the cutter at L/2 + voidWidth/2 puts its inner face exactly on Y = L/2.
            // With width 22.8 the cutter is 91.2 square, centred 45.6 beyond the end.
            translocationDistance.Y = boxCulvertData.barrelData.LengthCLCulvert / 2.0 + voidWidth / 2.0;
            translocationDistance.Z = 0.0;
            translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
            leftSkewVoidSolid.Transform(translation);
            translocationDistance.Y = boxCulvertData.barrelData.LengthCLCulvert / 2.0;
            // The pivot reuses the point with only Y changed, so it is (0, L/2, 0), the centreline
            // end. Turning about Z there keeps the centreline length while the face swings to the
            // skew angle.
            leftSkewVoidSolid.Rotate(ref translocationDistance, 0.0, 0.0, ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew));

            Utilities.ComApp.ActiveModelReference.AddElement(leftSkewVoidSolid);
            boxCulvertBoundarySolid = Utilities.ComApp.SmartSolid.SolidSubtract(boxCulvertBoundarySolid, leftSkewVoidSolid);

            // right skew

            SmartSolidElement rightSkewVoidSolid = Utilities.ComApp.SmartSolid.CreateSlab(null, voidWidth, voidWidth, skewVoidHeight);
            translocationDistance.X = 0.0;
            // Mirror of the left cutter on the −Y side, later turned about (0, −L/2, 0) by the
            // right skew.
            translocationDistance.Y = -(boxCulvertData.barrelData.LengthCLCulvert / 2.0 + voidWidth / 2.0);
            translocationDistance.Z = 0.0;
            translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
            rightSkewVoidSolid.Transform(translation);
            translocationDistance.Y = -boxCulvertData.barrelData.LengthCLCulvert / 2.0;
            rightSkewVoidSolid.Rotate(ref translocationDistance, 0.0, 0.0, ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew));


            Utilities.ComApp.ActiveModelReference.AddElement(rightSkewVoidSolid);
            boxCulvertBoundarySolid = Utilities.ComApp.SmartSolid.SolidSubtract(boxCulvertBoundarySolid, rightSkewVoidSolid);

            // Both cutters are removed only after both subtractions are done.
            Utilities.ComApp.ActiveModelReference.RemoveElement(leftSkewVoidSolid);
            Utilities.ComApp.ActiveModelReference.RemoveElement(rightSkewVoidSolid);
            return boxCulvertBoundarySolid;
        }

        /// <summary>
        /// Adds a headwall at each end whose head/cutoff data is valid. Each wall is a slab
        /// spanning the skewed box width plus its own skewed thickness, with its outer face flush
        /// with the centreline end. It is lifted to the tilted barrel top at that end and turned by
        /// that end's skew. Finally it is cut back at the box's sides and cut by the barrel solid.
        /// </summary>
        public static void CreateHeadWall(BoxCulvertData boxCulvertData, double totalBarrelWidth, double totalBarrelHeight, SmartSolidElement boxCulvertBoundarySolid)
        {
            // Width of the side trimming blocks. They remove only what lies between |X| = W/2 and
            // W/2 + 30.
            double tiesideLength = 30.0;
            // Half the top slab thickness. Each headwall is made this much taller and reaches this
            // far down into the top slab.
            double topThicknessAdjustment = boxCulvertData.barrelData.BarrelThicknessTop / 2;
            if (boxCulvertData.LeftHeadCutoffWallData.ValidData)
            {
                // Along the skewed end the box spans W/cos(skew), and the wall's own thickness
                // adds width/cos(skew). Example: W 22.8, skew 30°, width 1 give 26.33 + 1.15 ≈
                // 27.48.
                double headWallLength = totalBarrelWidth / Math.Cos(ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew));
                double leftHWCLADJ = boxCulvertData.LeftHeadCutoffWallData.HeadwallWidth / Math.Cos(ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew));
                headWallLength += leftHWCLADJ;

                SmartSolidElement leftHeadWallSolid =
                    Utilities.ComApp.SmartSolid.CreateSlab(null, headWallLength,
                        boxCulvertData.LeftHeadCutoffWallData.HeadwallWidth,
                        boxCulvertData.LeftHeadCutoffWallData.HeadwallHeight + topThicknessAdjustment);

                // Rise of the +Y end after the slope tilt, L/2 × slope/100; e.g. 100/2 × 0.02 = 1.
                double runAdjustment = boxCulvertData.barrelData.LengthCLCulvert / 2.0 * Math.Tan(ConvertSlopeToRadians(boxCulvertData.barrelData.Slope));
                Point3d translocationDistance;
                translocationDistance.X = 0.0;
                // Centre half a wall thickness inside the end, so the outer face lands on Y = L/2.
                translocationDistance.Y = boxCulvertData.barrelData.LengthCLCulvert / 2.0 - boxCulvertData.LeftHeadCutoffWallData.HeadwallWidth / 2.0;
                double heightAdjustment = -1.0 * (boxCulvertData.LeftHeadCutoffWallData.HeadwallHeight + topThicknessAdjustment) / 2.0;
                heightAdjustment += boxCulvertData.LeftHeadCutoffWallData.HeadwallHeight;
                // The centre is the box top at this end plus HeadwallHeight/2 − t/4, so the wall
                // top sits HeadwallHeight above the box top. Example: box height 10.2, rise 1,
                // HeadwallHeight 3, top thickness 1 give a centre of 5.1 + 1 + 1.25 = 7.35. The
                // wall then spans 5.6 to 9.1.
                translocationDistance.Z = totalBarrelHeight / 2.0 + runAdjustment + heightAdjustment;
                var translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                leftHeadWallSolid.Transform(translation);
                translocationDistance.Y = boxCulvertData.barrelData.LengthCLCulvert / 2.0;
                // Turned about Z through (0, L/2) so it follows the skewed end plane that
                // RemoveSkews cut.
                leftHeadWallSolid.Rotate(ref translocationDistance, 0.0, 0.0, ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew));



                var leftHeadWallTempSolid1 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        tiesideLength,
                        1000.0,
                        1000.0);

                // This block is centred just outside the box's +X face. Subtracting it cuts the
                // wall end back to X = W/2 over a 30-unit band, within a 1000-unit span centred on
                // the origin in Y and Z.
                translocationDistance.X = totalBarrelWidth / 2.0 + tiesideLength / 2.0;
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                leftHeadWallTempSolid1.Transform(translation);
                Utilities.ComApp.ActiveModelReference.AddElement(leftHeadWallTempSolid1);

                leftHeadWallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(leftHeadWallSolid, leftHeadWallTempSolid1);

                var leftHeadWallTempSolid2 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        tiesideLength,
                        1000.0,
                        1000.0);

                // Matching block at the −X face.
                translocationDistance.X = -1.0 * (totalBarrelWidth / 2.0 + tiesideLength / 2.0);
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                leftHeadWallTempSolid2.Transform(translation);
                Utilities.ComApp.ActiveModelReference.AddElement(leftHeadWallTempSolid2);

                leftHeadWallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(leftHeadWallSolid, leftHeadWallTempSolid2);



                Utilities.ComApp.ActiveModelReference.RemoveElement(leftHeadWallTempSolid1);
                Utilities.ComApp.ActiveModelReference.RemoveElement(leftHeadWallTempSolid2);
                // Subtracting the finished barrel removes wherever the wall overlaps it, such as
                // the part reaching into the top slab.
                leftHeadWallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(leftHeadWallSolid, boxCulvertBoundarySolid);


                Utilities.ComApp.ActiveModelReference.AddElement(leftHeadWallSolid);



            }

            // Mirror of the left headwall for the −Y end. The rise is negated, and the wall is
            // centred half a thickness inside Y = −L/2.
            if (boxCulvertData.RightHeadCutoffWallData.ValidData)
            {
                double headWallLength = totalBarrelWidth / Math.Cos(ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew));
                double rightHWCLADJ = boxCulvertData.RightHeadCutoffWallData.HeadwallWidth / Math.Cos(ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew));
                headWallLength += rightHWCLADJ;

                SmartSolidElement rightHeadWallSolid =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                    headWallLength,
                    boxCulvertData.RightHeadCutoffWallData.HeadwallWidth,
                    boxCulvertData.RightHeadCutoffWallData.HeadwallHeight + topThicknessAdjustment);

                double runAdjustment = -boxCulvertData.barrelData.LengthCLCulvert / 2.0 * Math.Tan(ConvertSlopeToRadians(boxCulvertData.barrelData.Slope));
                Point3d translocationDistance;
                translocationDistance.X = 0.0;
                translocationDistance.Y = -boxCulvertData.barrelData.LengthCLCulvert / 2.0 + boxCulvertData.RightHeadCutoffWallData.HeadwallWidth / 2.0;
                double heightAdjustment = -1.0 * (boxCulvertData.RightHeadCutoffWallData.HeadwallHeight + topThicknessAdjustment) / 2.0;
                heightAdjustment += boxCulvertData.RightHeadCutoffWallData.HeadwallHeight;
                translocationDistance.Z = totalBarrelHeight / 2.0 + runAdjustment + heightAdjustment;
                var rightTranslocation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                var translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                rightHeadWallSolid.Transform(translation);
                translocationDistance.Y = -(boxCulvertData.barrelData.LengthCLCulvert / 2.0);
                rightHeadWallSolid.Rotate(ref translocationDistance, 0.0, 0.0, ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew));

                var rightHeadWallTempSolid1 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        tiesideLength,
                        1000.0,
                        1000.0);

                // At this end the −X face is trimmed first, then the +X face. Each block is
                // removed right after its subtraction.
                translocationDistance.X = -1.0 * (totalBarrelWidth / 2.0 + tiesideLength / 2.0);
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                rightHeadWallTempSolid1.Transform(translation);
                Utilities.ComApp.ActiveModelReference.AddElement(rightHeadWallTempSolid1);

                rightHeadWallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(rightHeadWallSolid, rightHeadWallTempSolid1);
                Utilities.ComApp.ActiveModelReference.RemoveElement(rightHeadWallTempSolid1);
                var rightHeadWallTempSolid2 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        tiesideLength,
                        1000.0,
                        1000.0);

                translocationDistance.X = totalBarrelWidth / 2.0 + tiesideLength / 2.0;
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                rightHeadWallTempSolid2.Transform(translation);
                Utilities.ComApp.ActiveModelReference.AddElement(rightHeadWallTempSolid2);

                rightHeadWallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(rightHeadWallSolid, rightHeadWallTempSolid2);
                Utilities.ComApp.ActiveModelReference.RemoveElement(rightHeadWallTempSolid2);


                rightHeadWallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(rightHeadWallSolid, boxCulvertBoundarySolid);

                Utilities.ComApp.ActiveModelReference.AddElement(rightHeadWallSolid);
            }
        }

        /// <summary>
        /// Adds a cutoff wall below each end whose head/cutoff data is valid. Its section is an L:
        /// a top layer as thick as the bottom slab, running CutoffExtension outward, with a
        /// downstand CutoffWidth wide at the outer edge. The full section is CutoffHeight deep. It
        /// is turned by the skew, moved beyond the end, lowered so its top is level with the top of
        /// the bottom slab, and cut back to the box width.
        /// </summary>
        public static void CreateCutoffWall(BoxCulvertData boxCulvertData, double totalBarrelWidth, double totalBarrelHeight, SmartSolidElement boxCulvertBoundarySolid)
        {

            if (boxCulvertData.LeftHeadCutoffWallData.ValidData)
            {

                // Twice the skewed width, so the turned slab still spans the box before the side
                // blocks trim it.
                double wallLength = totalBarrelWidth / Math.Cos(ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew)) * 2;

                SmartSolidElement cutoffWallParentSolid =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        wallLength,
                                boxCulvertData.LeftHeadCutoffWallData.CutoffExtension,

                        boxCulvertData.LeftHeadCutoffWallData.CutoffHeight);

                
                // The void leaves the top layer and the downstand strip. Example: extension 4,
                // width 1, height 5 and bottom slab 1.2 give a 3 × 3.8 void.
                double cutoffVoidHeight = boxCulvertData.LeftHeadCutoffWallData.CutoffHeight - boxCulvertData.barrelData.BarrelThicknessBottom;
                double cutoffVoidWidth = boxCulvertData.LeftHeadCutoffWallData.CutoffExtension - boxCulvertData.LeftHeadCutoffWallData.CutoffWidth;
                SmartSolidElement cutoffWallVoidSolid =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        wallLength,
                        cutoffVoidWidth,
                        cutoffVoidHeight);

                Point3d translocationDistance;
                translocationDistance.X = 0.0;
                // Offsets of −CutoffWidth/2 in Y and −BarrelThicknessBottom/2 in Z push the void
                // against the −Y and bottom faces. With the numbers above, it spans Y −2 to 1 and
                // Z −2.5 to 1.3. That leaves Y 1 to 2 at full height and Z 1.3 to 2.5 at full
                // length.
                translocationDistance.Y = -(boxCulvertData.LeftHeadCutoffWallData.CutoffExtension - cutoffVoidWidth) / 2.0;
                translocationDistance.Z = -(boxCulvertData.LeftHeadCutoffWallData.CutoffHeight - cutoffVoidHeight) / 2.0;
                Transform3d translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallVoidSolid.Transform(translation);
                cutoffWallParentSolid = Utilities.ComApp.SmartSolid.SolidSubtract(cutoffWallParentSolid, cutoffWallVoidSolid);
                // The pivot is the point still holding the void offset, (0, −CutoffWidth/2,
                // −BarrelThicknessBottom/2). Only its X and Y matter for a turn about Z.
                cutoffWallParentSolid.Rotate(ref translocationDistance, 0.0, 0.0, ConvertDegreesToRadians(boxCulvertData.barrelData.LeftSkew));


                translocationDistance.X = 0.0;
                // Centred CutoffExtension/2 beyond the +Y end, so the section starts at the end
                // and its downstand sits at the far edge.
                translocationDistance.Y = boxCulvertData.barrelData.LengthCLCulvert / 2.0 + boxCulvertData.LeftHeadCutoffWallData.CutoffExtension / 2.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallParentSolid.Transform(translation);

                translocationDistance.X = 0.0;
                translocationDistance.Y = 0.0;
                // Puts the top at the box bottom plus the bottom slab thickness, raised by the
                // slope rise at this end. Example: box height 10.2, cutoff height 5, bottom 1.2,
                // rise 1 give a centre of −5.1 − 2.5 + 1.2 + 1 = −5.4 and a top at −2.9.
                double heightAdjust = -totalBarrelHeight / 2.0 - boxCulvertData.LeftHeadCutoffWallData.CutoffHeight / 2.0 + boxCulvertData.barrelData.BarrelThicknessBottom;
                double radiansSlope = ConvertSlopeToRadians(boxCulvertData.barrelData.Slope);
                heightAdjust += boxCulvertData.barrelData.LengthCLCulvert / 2.0 * Math.Tan(radiansSlope);
                translocationDistance.Z = heightAdjust;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallParentSolid.Transform(translation);

                // These blocks are 1000 wide, so they remove everything from |X| = W/2 out to W/2
                // + 1000.
                double tieSideLength = 1000;
                SmartSolidElement cutoffWallVoidSolid1 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                                                            tieSideLength,
                                                            1000,
                                                            1000);

                translocationDistance.X = totalBarrelWidth / 2.0 + tieSideLength / 2.0;
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallVoidSolid1.Transform(translation);

                Utilities.ComApp.ActiveModelReference.AddElement(cutoffWallVoidSolid1);

                SmartSolidElement cutoffWallVoidSolid2 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                                                            tieSideLength,
                                                            1000,
                                                            1000);

                translocationDistance.X = -1.0 * (totalBarrelWidth / 2.0 + tieSideLength / 2.0);
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallVoidSolid2.Transform(translation);
                Utilities.ComApp.ActiveModelReference.AddElement(cutoffWallVoidSolid2);

                cutoffWallParentSolid = Utilities.ComApp.SmartSolid.SolidSubtract(cutoffWallParentSolid, cutoffWallVoidSolid1);
                cutoffWallParentSolid = Utilities.ComApp.SmartSolid.SolidSubtract(cutoffWallParentSolid, cutoffWallVoidSolid2);

                Utilities.ComApp.ActiveModelReference.RemoveElement(cutoffWallVoidSolid1);
                Utilities.ComApp.ActiveModelReference.RemoveElement(cutoffWallVoidSolid2);

                Utilities.ComApp.ActiveModelReference.AddElement(cutoffWallParentSolid);


            }

            // Mirror for the −Y end. The void is pushed toward +Y so the downstand lands on the
            // outer −Y edge. The section is centred beyond −L/2, and the slope rise is subtracted.
            if (boxCulvertData.RightHeadCutoffWallData.ValidData)
            {
                double wallLength = totalBarrelWidth / Math.Cos(ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew)) * 2;

                SmartSolidElement cutoffWallParentSolid =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                                wallLength,
                                        boxCulvertData.RightHeadCutoffWallData.CutoffExtension,

                        boxCulvertData.RightHeadCutoffWallData.CutoffHeight);


                double cutoffVoidHeight = boxCulvertData.RightHeadCutoffWallData.CutoffHeight - boxCulvertData.barrelData.BarrelThicknessBottom;
                double cutoffVoidWidth = boxCulvertData.RightHeadCutoffWallData.CutoffExtension - boxCulvertData.RightHeadCutoffWallData.CutoffWidth;
                SmartSolidElement cutoffWallVoidSolid =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                        wallLength,
                        cutoffVoidWidth,
                        cutoffVoidHeight);

                Point3d translocationDistance;
                translocationDistance.X = 0.0;
                translocationDistance.Y = (boxCulvertData.RightHeadCutoffWallData.CutoffExtension - cutoffVoidWidth) / 2.0;
                translocationDistance.Z = -(boxCulvertData.RightHeadCutoffWallData.CutoffHeight - cutoffVoidHeight) / 2.0;
                Transform3d translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallVoidSolid.Transform(translation);
                cutoffWallParentSolid = Utilities.ComApp.SmartSolid.SolidSubtract(cutoffWallParentSolid, cutoffWallVoidSolid);
                cutoffWallParentSolid.Rotate(ref translocationDistance, 0.0, 0.0, ConvertDegreesToRadians(boxCulvertData.barrelData.RightSkew));


                translocationDistance.X = 0.0;
                translocationDistance.Y = -(boxCulvertData.barrelData.LengthCLCulvert / 2.0 + boxCulvertData.RightHeadCutoffWallData.CutoffExtension / 2.0);
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallParentSolid.Transform(translation);

                translocationDistance.X = 0.0;
                translocationDistance.Y = 0.0;
                double heightAdjust = -totalBarrelHeight / 2.0 - boxCulvertData.RightHeadCutoffWallData.CutoffHeight / 2.0 + boxCulvertData.barrelData.BarrelThicknessBottom;
                double radiansSlope = ConvertSlopeToRadians(boxCulvertData.barrelData.Slope);
                heightAdjust -= boxCulvertData.barrelData.LengthCLCulvert / 2.0 * Math.Tan(radiansSlope);
                translocationDistance.Z = heightAdjust;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallParentSolid.Transform(translation);

                double tieSideLength = 1000;
                SmartSolidElement cutoffWallVoidSolid1 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                                                            tieSideLength,
                                                            1000,
                                                            1000);

                translocationDistance.X = totalBarrelWidth / 2.0 + tieSideLength / 2.0;
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallVoidSolid1.Transform(translation);

                Utilities.ComApp.ActiveModelReference.AddElement(cutoffWallVoidSolid1);

                SmartSolidElement cutoffWallVoidSolid2 =
                    Utilities.ComApp.SmartSolid.CreateSlab(null,
                                                            tieSideLength,
                                                            1000,
                                                            1000);

                translocationDistance.X = -1.0 * (totalBarrelWidth / 2.0 + tieSideLength / 2.0);
                translocationDistance.Y = 0.0;
                translocationDistance.Z = 0.0;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                cutoffWallVoidSolid2.Transform(translation);
                Utilities.ComApp.ActiveModelReference.AddElement(cutoffWallVoidSolid2);

                cutoffWallParentSolid = Utilities.ComApp.SmartSolid.SolidSubtract(cutoffWallParentSolid, cutoffWallVoidSolid1);
                cutoffWallParentSolid = Utilities.ComApp.SmartSolid.SolidSubtract(cutoffWallParentSolid, cutoffWallVoidSolid2);

                Utilities.ComApp.ActiveModelReference.RemoveElement(cutoffWallVoidSolid2);
                Utilities.ComApp.ActiveModelReference.RemoveElement(cutoffWallVoidSolid1);

                Utilities.ComApp.ActiveModelReference.AddElement(cutoffWallParentSolid);
            }
        }

        /// <summary>
        /// Builds one wing wall, with footing and toe, from the data set chosen by side and
        /// location, and adds it centred on the origin. The stem is a wallLength × wallWidth ×
        /// wallHeight slab, optionally cut to slope toward tipHeight. A footing sits under the stem
        /// and a toe block hangs below the footing's toe edge. The three parts are united and
        /// turned about Z by skewAngle.
        /// </summary>
        public static void CreateWingWall(BoxCulvertData boxCulvertData, double totalBarrelHeight, Side side, Location location)
        {
            double wallHeight = 0.0;
            double tipHeight = 0.0;
            double wallLength = 0.0;
            double wallWidth = 0.0;
            double toeExtension = 0.0;
            double backExtension = 0.0;
            double baseDepth = 0.0;
            double toeWidth = 0.0;
            double toeHeight = 0.0;
            // Sign that chooses which end keeps full height when the top is sloped. Left-begin
            // sets −1 and left-end sets +1; both right cases keep the default 1.
            double directionAdjust = 1.0;
            double oddSkewAdjust = 0.0;
            double framept2X = 0.0;
            double framept2Y = 0.0;
            // Only the left-begin case assigns a skew angle from its data. The other cases keep 0
            // and are not turned.
            double skewAngle = 0.0;

            if (side == Side.Left && location == Location.Begin)
            {
                wallHeight = boxCulvertData.LeftBeginWingWallData.WallHeight;
                tipHeight = boxCulvertData.LeftBeginWingWallData.TipHeight;
                wallLength = boxCulvertData.LeftBeginWingWallData.WallLength;
                wallWidth = boxCulvertData.LeftBeginWingWallData.WallWidth;
                toeExtension = boxCulvertData.LeftBeginWingWallData.ToeExtension;
                backExtension = boxCulvertData.LeftBeginWingWallData.BackExtension;
                baseDepth = boxCulvertData.LeftBeginWingWallData.BaseDepth;
                toeWidth = boxCulvertData.LeftBeginWingWallData.ToeWidth;
                toeHeight = boxCulvertData.LeftBeginWingWallData.ToeHeight;
                directionAdjust = -1.0;
                framept2X = 0;
                framept2Y = 0.0;
                skewAngle = boxCulvertData.LeftBeginWingWallData.SkewAngle;
            }

            else if (side == Side.Left && location == Location.End)
            {
                wallHeight = boxCulvertData.LeftEndWingWallData.WallHeight;
                tipHeight = boxCulvertData.LeftEndWingWallData.TipHeight;
                wallLength = boxCulvertData.LeftEndWingWallData.WallLength;
                wallWidth = boxCulvertData.LeftEndWingWallData.WallWidth;
                toeExtension = boxCulvertData.LeftEndWingWallData.ToeExtension;
                backExtension = boxCulvertData.LeftEndWingWallData.BackExtension;
                baseDepth = boxCulvertData.LeftEndWingWallData.BaseDepth;
                toeWidth = boxCulvertData.LeftEndWingWallData.ToeWidth;
                toeHeight = boxCulvertData.LeftEndWingWallData.ToeHeight;
                directionAdjust = 1.0;

            }
            else if (side == Side.Right && location == Location.Begin)
            {
                wallHeight = boxCulvertData.RightBeginWingWallData.WallHeight;
                tipHeight = boxCulvertData.RightBeginWingWallData.TipHeight;
                wallLength = boxCulvertData.RightBeginWingWallData.WallLength;
                wallWidth = boxCulvertData.RightBeginWingWallData.WallWidth;
                toeExtension = boxCulvertData.RightBeginWingWallData.ToeExtension;
                backExtension = boxCulvertData.RightBeginWingWallData.BackExtension;
                baseDepth = boxCulvertData.RightBeginWingWallData.BaseDepth;
                toeWidth = boxCulvertData.RightBeginWingWallData.ToeWidth;
                toeHeight = boxCulvertData.RightBeginWingWallData.ToeHeight;
            }
            else if (side == Side.Right && location == Location.End)
            {
                wallHeight = boxCulvertData.RightEndWingWallData.WallHeight;
                tipHeight = boxCulvertData.RightEndWingWallData.TipHeight;
                wallLength = boxCulvertData.RightEndWingWallData.WallLength;
                wallWidth = boxCulvertData.RightEndWingWallData.WallWidth;
                toeExtension = boxCulvertData.RightEndWingWallData.ToeExtension;
                backExtension = boxCulvertData.RightEndWingWallData.BackExtension;
                baseDepth = boxCulvertData.RightEndWingWallData.BaseDepth;
                toeWidth = boxCulvertData.RightEndWingWallData.ToeWidth;
                toeHeight = boxCulvertData.RightEndWingWallData.ToeHeight;
            }


            SmartSolidElement wallSolid =
                Utilities.ComApp.SmartSolid.CreateSlab(null,
                wallLength,
                wallWidth,
                wallHeight);

            // A sloped top is cut only when tip and wall heights differ; equal heights leave a
            // flat stem.
            if (wallHeight != tipHeight)
            {
                double offset = wallHeight - tipHeight;
                double xBaseLength = wallLength;
                // Angle whose tangent is the drop over the wall length. Example: height 10, tip 4,
                // length 12 give atan(6/12) ≈ 0.464 rad (26.6°).
                double tanRadians = Math.Atan(offset / xBaseLength);
                SmartSolidElement offsetChopperSolid =

                        Utilities.ComApp.SmartSolid.CreateSlab(null,
                        wallLength * 5,
                        wallWidth,
                        wallHeight);
                // Raised by wallHeight, the five-times-longer chopper's bottom face lies on the
                // stem's top face at Z = wallHeight/2 before it is tilted.
                Point3d translocationDistance;
                translocationDistance.X = 0.0;
                translocationDistance.Y = 0.0;
                translocationDistance.Z = wallHeight;
                Transform3d translation;
                translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
                offsetChopperSolid.Transform(translation);

                Point3d rotationOriginPoint;
                // The pivot is on the stem's top edge at X = −directionAdjust × wallLength/2.
                // Turning about Y there keeps that end at full height, while the chopper's lower
                // face slopes by the offset across the wall length.
                rotationOriginPoint.X = -directionAdjust * wallLength / 2.0;
                rotationOriginPoint.Y = 0.0;
                double heightAdj = wallHeight;
                rotationOriginPoint.Z = heightAdj / 2;
                offsetChopperSolid.Rotate(ref rotationOriginPoint, 0.0, directionAdjust * tanRadians, 0.0);

                // Any exception here is swallowed. If the subtraction throws, wallSolid keeps its
                // flat top and the wall is still built.
                try
                {
                    wallSolid = Utilities.ComApp.SmartSolid.SolidSubtract(wallSolid, offsetChopperSolid);
                    Utilities.ComApp.ActiveModelReference.AddElement(offsetChopperSolid);
                    Utilities.ComApp.ActiveModelReference.RemoveElement(offsetChopperSolid);
                }
                catch(Exception)
                {

                }

            }


            // Footing depth along Y covers the stem, plus the toe extension on +Y and the back
            // extension on −Y.
            double wingWallLength = wallWidth + toeExtension + backExtension;

            SmartSolidElement wallFootingSolid =

                Utilities.ComApp.SmartSolid.CreateSlab(null,
                wallLength,
                wingWallLength,
                baseDepth);

            // Shift that lets the toe side reach toeExtension past the stem, equal to (back −
            // toe)/2. Example: width 1, toe 3 and back 2 give a 6-deep footing centred at Y = 0.5,
            // spanning −2.5 to 3.5.
            double wallWidthDelta = wingWallLength / 2.0 - toeExtension - wallWidth / 2.0;

            Point3d wallFootingTranslocationDistance;
            wallFootingTranslocationDistance.X = 0.0;
            wallFootingTranslocationDistance.Y = -wallWidthDelta;
            // Lowered by half the stem height and half the footing depth, so the footing top meets
            // the stem bottom.
            wallFootingTranslocationDistance.Z = -(wallHeight / 2.0 + baseDepth / 2.0);
            Transform3d wallFootingTranslation;
            wallFootingTranslation = Utilities.ComApp.Transform3dFromPoint3d(ref wallFootingTranslocationDistance);
            wallFootingSolid.Transform(wallFootingTranslation);



            // The toe block supplies only the part below the footing, toeHeight − baseDepth, so
            // the total depth at the toe equals toeHeight.
            SmartSolidElement wallToeSolid =

                Utilities.ComApp.SmartSolid.CreateSlab(null,
                wallLength,
                toeWidth,
                toeHeight - baseDepth);

            wallFootingTranslocationDistance.X = 0.0;
            // The toe block's outer face is flush with the footing's toe edge at Y = wallWidth/2 +
            // toeExtension. With toe width 1 it spans 2.5 to 3.5.
            wallFootingTranslocationDistance.Y = -(-toeExtension - wallWidth / 2.0 + toeWidth / 2.0);
            double heightDelta = toeHeight - baseDepth;
            // Starts from the footing centre still held in Z, drops to the footing bottom, then
            // drops half the block height, so the block hangs below the footing. Example: height
            // 10, base 1, toe 2.5 give a footing centre of −5.5 and a block from −7.5 to −6.
            wallFootingTranslocationDistance.Z = wallFootingTranslocationDistance.Z - baseDepth / 2.0 - heightDelta / 2;
            wallFootingTranslation = Utilities.ComApp.Transform3dFromPoint3d(ref wallFootingTranslocationDistance);
            wallToeSolid.Transform(wallFootingTranslation);






            // Stem, footing and toe become one solid before the skew turn, so all three turn
            // together.
            wallSolid = Utilities.ComApp.SmartSolid.SolidUnion(wallSolid, wallFootingSolid);
            wallSolid = Utilities.ComApp.SmartSolid.SolidUnion(wallSolid, wallToeSolid);


            Point3d xyamount;
            Point3d translocationDistance2;

            translocationDistance2.X = 0.0;
            translocationDistance2.Y = 0.0;
            translocationDistance2.Z = 0.0;

            xyamount.X = 0.0;
            xyamount.Y = 0.0;
            xyamount.Z = 0.0;

            // Turned about Z at the origin, the stem's centre, by skewAngle degrees.
            wallSolid.Rotate(ref xyamount, 0.0, 0.0, ConvertDegreesToRadians(skewAngle));
            Utilities.ComApp.ActiveModelReference.AddElement(wallSolid);
        }

        /// <summary>
        /// Converts a percentage grade over a horizontal length to a rise: 2% over 50 is 1. It uses
        /// the same formula as CalculateDeltaFromSlopeRun.
        /// </summary>
        public static double SlopeToElevationChange(double slopePercentage, double length)
        {
            return slopePercentage / 100 * length;
        }

        /// <summary>
        /// Makes a closed shape in the active model from points in master units and returns it as a
        /// COM ShapeElement. Points are scaled by the model's UORs per master unit; with 1000, X =
        /// 2.5 becomes 2500. The shape is built and added through the DgnPlatformNET API, then
        /// looked up in the COM model by its element ID so the caller gets the interop object.
        /// </summary>
        public static ShapeElement CreateCOMShapeElement(Bentley.Interop.MicroStationDGN.Element elementTemplate, Point3d[] points)
        {
            double uorsPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            Bentley.GeometryNET.DPoint3d[] p = new Bentley.GeometryNET.DPoint3d[points.Length];
            int count = 0;
            foreach (Point3d point in points)
            {
                p[count].X = point.X * uorsPerMaster;
                p[count].Y = point.Y * uorsPerMaster;
                p[count].Z = point.Z * uorsPerMaster;
                count++;
            }

            var myShapeElement = new Bentley.DgnPlatformNET.Elements.ShapeElement(Session.Instance.GetActiveDgnModel(), null, p);

            // The element hasn't been saved to the model yet
            myShapeElement.AddToModel();

            // The ID is read after AddToModel, so the COM model can find the same element.
            long elementId = (long)myShapeElement.ElementId;
            ShapeElement comShapeElement = (ShapeElement)Utilities.ComApp.ActiveModelReference.GetElementByID(ref elementId);


            return comShapeElement;


        }

        /// <summary>
        /// Returns a cutter for one long edge of a barrel opening, in the opening's own frame
        /// centred on the origin. A square BarrelChamfer prism running barrelLength along Y is
        /// turned 45° about Y into a diamond and centred on the chosen corner. Subtracting it from
        /// the opening removes a right triangle with legs of BarrelChamfer/√2; e.g. 0.5 gives legs
        /// of about 0.354.
        /// </summary>
        public static SmartSolidElement CreateBarrelChamfer(BoxCulvertData boxCulvertData, double barrelLength, LocationPoint location)
        {
            SmartSolidElement chamferSolid =
                Utilities.ComApp.SmartSolid.CreateSlab(null,
                    boxCulvertData.barrelData.BarrelChamfer,
                    barrelLength,
                    boxCulvertData.barrelData.BarrelChamfer);
            Point3d chamferOrigin;
            chamferOrigin.X = 0;
            chamferOrigin.Y = 0;
            chamferOrigin.Z = 0;
            chamferSolid.Rotate(ref chamferOrigin, 0, ConvertDegreesToRadians(45), 0);

            Point3d translocationDistance;
            translocationDistance.X = 0;
            translocationDistance.Y = 0;
            translocationDistance.Z = 0;
            // A value not listed falls to default and leaves the cutter at the centre of the
            // opening.
            switch (location)
            {
                case LocationPoint.TopRight:
                    translocationDistance.X = boxCulvertData.barrelData.BarrelWidth / 2;
                    translocationDistance.Y = 0;
                    translocationDistance.Z = boxCulvertData.barrelData.BarrelHeight / 2;
                    break;
                case LocationPoint.TopLeft:
                    translocationDistance.X = -boxCulvertData.barrelData.BarrelWidth / 2;
                    translocationDistance.Y = 0;
                    translocationDistance.Z = boxCulvertData.barrelData.BarrelHeight / 2;
                    break;
                case LocationPoint.BottomLeft:
                    translocationDistance.X = -boxCulvertData.barrelData.BarrelWidth / 2;
                    translocationDistance.Y = 0;
                    translocationDistance.Z = -boxCulvertData.barrelData.BarrelHeight / 2;
                    break;
                case LocationPoint.BottomRight:
                    translocationDistance.X = boxCulvertData.barrelData.BarrelWidth / 2;
                    translocationDistance.Y = 0;
                    translocationDistance.Z = -boxCulvertData.barrelData.BarrelHeight / 2;
                    break;
                default:
                    break;
            }
            var translation = Utilities.ComApp.Transform3dFromPoint3d(ref translocationDistance);
            chamferSolid.Transform(translation);

            return chamferSolid;
        }

        /// <summary>
        /// 180 gives π; 30 gives about 0.5236.
        /// </summary>
        public static double ConvertDegreesToRadians(double angle)
        {
            return (System.Math.PI / 180) * angle;
        }

        /// <summary>
        /// Treats slope as a percent grade and returns its angle: 2 gives atan(0.02) ≈ 0.0200 rad,
        /// and negative slopes give negative angles.
        /// </summary>
        public static double ConvertSlopeToRadians(double slope)
        {
            double angle = Math.Atan(slope / 100);
            return angle;
        }

        /// <summary>
        /// Rise over a run for a percent slope: 2 over 10.2 gives 0.204. DrawBox uses the box
        /// height as the run.
        /// </summary>
        public static double CalculateDeltaFromSlopeRun(double slope, double run)
        {
            return slope * run / 100;
        }
        /// <summary>
        /// Corner of a barrel opening on which CreateBarrelChamfer centres its cutter.
        /// </summary>
        public enum LocationPoint
        {
            TopLeft,
            TopRight,
            BottomLeft,
            BottomRight
        }
    }
}
