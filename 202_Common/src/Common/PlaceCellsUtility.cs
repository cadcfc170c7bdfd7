/*
 * Places groups of center, upstream and downstream cells along a linear MicroStation element. The
 * overload that takes a parameter object finds the element by ID, copies the parameters into the
 * shared application settings, prepares the pay item database and the alignment cache, and then
 * calls the lower-level DrawCellGroup. That overload stores the element and a new ElementBuilders
 * in static fields. RunBuilders then calls the three Build methods in an order set by the cell
 * justification, and ElementBuilders places the collected cells in one graphic group. The Build
 * methods read their values from settings, so InitializeUserSettings must run before them.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;
using static Bentley.DgnPlatformNET.AttachmentElementQueries;

using BlockGroup = PlaceBlockGroup;
using Forms = Bentley.Windowing.WindowsForms;
using MSWnd = Bentley.Windowing;
using MSDGN = Bentley.DgnPlatformNET;
using MSInterop = Bentley.Interop.MicroStationDGN;
using MSGeom = Bentley.GeometryNET;
using MSEle = Bentley.MstnPlatformNET;
using InteropEle = Bentley.Interop.MicroStationDGN;


namespace Common
{
    internal static class PlaceCellsUtility
    {
        /// <summary>
        /// Holds the cells built during one DrawCellGroup call. It is created when that call
        /// starts, the Build methods use it for CellName and CellGenerator, and it is set back to
        /// null when the call ends.
        /// </summary>
        private static BlockGroup.ElementBuilders ebuilders;
        /// <summary>
        /// The element being decorated during the current DrawCellGroup call. The Build methods
        /// position cells against it, and it is cleared afterwards.
        /// </summary>
        static Bentley.Interop.MicroStationDGN.Element Element { get; set; }

        /// <summary>
        /// Place accesoraies on a linear element.
        /// </summary>
        public static void DrawCellGroup(DrawCellGroupParams drawCellGroupParams)
        {
            // The parameter path never draws with custom center values. The flag is forced off for
            // the run, and this saved value is put back in the finally block, even when the
            // element is not found or drawing throws.
            bool useCustomOffsets = BlockGroup.Properties.Settings.Default.userCustomCenterDraw; // save current value
            try
            {
                BlockGroup.Properties.Settings.Default.userCustomCenterDraw = false;

                // A value that Convert.ToInt64 cannot convert throws here, and the catch below
                // logs it, so nothing is drawn.
                long elementId = Convert.ToInt64(drawCellGroupParams.ElementId);
                
                InteropEle.Element element = GetElementByElementId(new MSDGN.ElementId(ref elementId));
                // If neither the active model nor any attachment holds the element, nothing is
                // drawn, and finally still restores the flag.
                if (element == null)
                    return;

                // ViewIndex is used as given, as an index into the COM Views collection of the
                // active design file.
                InteropEle.View view = BlockGroup.Program.microstation.ActiveDesignFile.Views[drawCellGroupParams.ViewIndex];
                InteropEle.Point3d point = new InteropEle.Point3d { X = drawCellGroupParams.PointX, Y = drawCellGroupParams.PointY, Z = drawCellGroupParams.PointZ };

                // Settings have to be filled before drawing because the Build methods read every
                // spacing, offset, cell name and style from Settings.Default, not from the
                // parameter object.
                InitializeUserSettings(drawCellGroupParams);
                PayItemDBUtility.InitializePayItemDatabase();
                PayItemDBUtility.InitializeControls();

                // Alignment caching is switched on only around the drawing call.
                AlignmentUtility.UseCache(true);
                DrawCellGroup(drawCellGroupParams.GraphicGroup, element, ref point, view, InteropEle.MsdDrawingMode.msdDrawingModeNormal);
                AlignmentUtility.UseCache(false);
            }

            catch(Exception e)
            {
                BlockGroup.Program.LogEx(e);
            }
            finally
            {
                BlockGroup.Properties.Settings.Default.userCustomCenterDraw = useCustomOffsets;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="drawCellGroupParams"></param>
        public static void InitializeUserSettings(DrawCellGroupParams drawCellGroupParams)
        {
            // Copies each parameter into its matching user setting. The values stay in
            // Settings.Default after the call, so later draws see them until they are overwritten.
            BlockGroup.Properties.Settings.Default.userBeginBuffer = drawCellGroupParams.BeginBuffer;
            BlockGroup.Properties.Settings.Default.userSpacingStyle = drawCellGroupParams.SpacingStyle;
            BlockGroup.Properties.Settings.Default.userSpacing = drawCellGroupParams.Spacing;
            BlockGroup.Properties.Settings.Default.userCenterCell = drawCellGroupParams.CenterCell;
            BlockGroup.Properties.Settings.Default.userCenterOffset = drawCellGroupParams.CenterOffset;
            BlockGroup.Properties.Settings.Default.userSelectedAlignment = drawCellGroupParams.SelectedAlignment;
            BlockGroup.Properties.Settings.Default.userAssocAlignment = drawCellGroupParams.AssocAlignment;
            BlockGroup.Properties.Settings.Default.userCenterDisplayMember = drawCellGroupParams.CenterDisplayMember;
            BlockGroup.Properties.Settings.Default.userPayItemDatabaseLocation = drawCellGroupParams.PayItemDatabaseLocation;
            BlockGroup.Properties.Settings.Default.userAECMergeDatabaseLocation = drawCellGroupParams.AECMergeDatabaseLocation;
            BlockGroup.Properties.Settings.Default.userAngleType = drawCellGroupParams.AngleType;
        }

        /// <summary>
        /// Place accesoraies on a linear element.
        /// </summary>
        /// <param name="graphicGroup">Graphic group for this invocation of PlaceActiveCell().</param>
        /// <param name="point">Identifies the side on which to locate the accessory.</param>
        public static void DrawCellGroup(int graphicGroup, Bentley.Interop.MicroStationDGN.Element element, ref Bentley.Interop.MicroStationDGN.Point3d point,
                                                Bentley.Interop.MicroStationDGN.View view, Bentley.Interop.MicroStationDGN.MsdDrawingMode drawMode)
        {
            // Element and ebuilders are static, so they are valid only from here until the reset
            // at the end, and calls must not overlap.
            Element = element;

            try
            {
                // A new builder with an empty element list and the target view is created for each
                // call, so cells from earlier calls are not carried over.
                ebuilders = new BlockGroup.ElementBuilders(new List<BlockGroup.PlaceElement>(), view);

                RunBuilders(ref point);
                // RunBuilders only generates cells. ProcessElements then places the collected
                // cells under the given graphic group with the given drawing mode. An exception in
                // either step is logged, and the reset below still runs.
                ebuilders.ProcessElements(graphicGroup, ref point, drawMode);
            }
            catch (Exception e)
            {
                BlockGroup.Program.LogEx(e);
            }

            Element = null;
            ebuilders = null;
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="point"></param>
        private static void RunBuilders(ref Bentley.Interop.MicroStationDGN.Point3d point)
        {
            //do center
            if (BlockGroup.CellJustification.IsCenter)
            {
                // The cell for the justified position is built first and the other two follow. If
                // none of IsCenter, IsUpStream or IsDownStream is true, no Build method runs.
                BuildCenterCell(ref point);
                BuildUpstreamCell(ref point);
                BuildDownstreamCell(ref point);
            }
            //do upstream
            else if (BlockGroup.CellJustification.IsUpStream)
            {
                BuildUpstreamCell(ref point);
                BuildCenterCell(ref point);
                BuildDownstreamCell(ref point);
            }
            //do downstream
            else if (BlockGroup.CellJustification.IsDownStream)
            {
                BuildDownstreamCell(ref point);
                BuildCenterCell(ref point);
                BuildUpstreamCell(ref point);
            }
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="point"></param>
        private static void BuildCenterCell(ref Bentley.Interop.MicroStationDGN.Point3d point)
        {
            // Defaults come from the user settings, and the custom flag swaps in all three custom
            // values together.
            double offset = BlockGroup.Properties.Settings.Default.userCenterOffset;
            double upstreamSpacing = BlockGroup.Properties.Settings.Default.userUpstreamSpacing;
            double downstreamSpacing = BlockGroup.Properties.Settings.Default.userDownstreamSpacing;

            if (BlockGroup.Properties.Settings.Default.userCustomCenterDraw)
            {
                offset = BlockGroup.Properties.Settings.Default.customCenterOffset;
                upstreamSpacing = BlockGroup.Properties.Settings.Default.customUpstreamSpacing;
                downstreamSpacing = BlockGroup.Properties.Settings.Default.customDownstreamSpacing;
            }

            // Downstream spacing is negated so that it runs opposite to upstream; for example, a
            // downstream spacing of 5.0 is passed as -5.0. Unlike the other two builders, the
            // center cell is not scaled by the closest-side factor.
            BlockGroup.PositionAndDrawCell pdc = new BlockGroup.PositionAndDrawCell(
                point, Element,
                BlockGroup.CellJustification.CellPosition.Center,
                offset,
                upstreamSpacing,
                -1 * downstreamSpacing);

            // The cell name is set on the shared builder before the draw call that uses its
            // CellGenerator.
            ebuilders.CellName = BlockGroup.Properties.Settings.Default.userCenterCell;

            if (BlockGroup.Properties.Settings.Default.userCustomCenterDraw)
            {
                ebuilders.CellName = BlockGroup.Properties.Settings.Default.userCustomCenterCellName;
            }

            // The spacing style picks the placement pattern. Each branch passes the builder's
            // CellGenerator and the shared point projection as delegates.
            if (BlockGroup.SpacingStyle.IsOnce)
            {
                pdc.DrawOnce(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsEndPoints)
            {
                pdc.DrawEndPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsVertex)
            {
                pdc.DrawVertexPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsIncrement || BlockGroup.SpacingStyle.IsEven || BlockGroup.SpacingStyle.IsMaxSpacing)
            {
                // Increment, even and max-spacing styles share DrawDistributedPoints. Any other
                // style reaches the exception below, which the DrawCellGroup catch logs, and the
                // remaining builders are skipped.
                pdc.DrawDistributedPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else
                throw new Exception("Not implemened");
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="point"></param>
        private static void BuildUpstreamCell(ref Bentley.Interop.MicroStationDGN.Point3d point)
        {
            // Upstream cells are optional, and when they are disabled nothing is added to the
            // builder.
            if (!BlockGroup.Properties.Settings.Default.userEnableUpstreamCell)
                return;

            // The integer result is used below as a multiplier on the upstream spacing.
            int closestSide = ElementUtility.GetClosestSideToPoint(Element, point);
            Bentley.Interop.MicroStationDGN.Element element = Element;
            if (element.IsComplexStringElement()) //if complex string get closest child
            {
                element = Common.ElementUtility.GetClosestElementToPoint(element.AsComplexStringElement(), point);
            }

            // The upstream cell uses the upstream offset and both spacings, and the custom flag
            // replaces all three at once.
            double Spacing = BlockGroup.Properties.Settings.Default.userUpstreamSpacing;
            double downSpacing = BlockGroup.Properties.Settings.Default.userDownstreamSpacing;
            double CenterOffset = BlockGroup.Properties.Settings.Default.userUpstreamOffset;

            // CustomOffset Code
            if (BlockGroup.Properties.Settings.Default.userCustomUpstreamDraw)
            {
                Spacing = BlockGroup.Properties.Settings.Default.customUpstreamSpacing;
                downSpacing = BlockGroup.Properties.Settings.Default.customDownstreamSpacing;
                CenterOffset = BlockGroup.Properties.Settings.Default.customUpstreamOffset;
            }

            // Only the upstream spacing takes the side factor. With a factor of -1, a spacing of
            // 2.0 becomes -2.0, while downSpacing passes through unchanged.
            Spacing = closestSide * Spacing;

            BlockGroup.PositionAndDrawCell pdc = new BlockGroup.PositionAndDrawCell(
                point, Element,
                BlockGroup.CellJustification.CellPosition.Upstream,
                CenterOffset,
                Spacing,
                downSpacing);

            // A custom cell name overrides the regular upstream cell when the custom upstream flag
            // is set.
            ebuilders.CellName = BlockGroup.Properties.Settings.Default.userUpstreamCell;

            if (BlockGroup.Properties.Settings.Default.userCustomUpstreamDraw)
            {
                ebuilders.CellName = BlockGroup.Properties.Settings.Default.userCustomUpstreamCellName;
            }

            // This uses the same style dispatch as the center cell, and an unsupported style
            // throws.
            if (BlockGroup.SpacingStyle.IsOnce)
            {
                pdc.DrawOnce(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsEndPoints)
            {
                pdc.DrawEndPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsVertex)
            {
                pdc.DrawVertexPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsIncrement || BlockGroup.SpacingStyle.IsEven || BlockGroup.SpacingStyle.IsMaxSpacing)
            {
                pdc.DrawDistributedPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else
                throw new Exception("Not implemened");
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="point"></param>
        private static void BuildDownstreamCell(ref Bentley.Interop.MicroStationDGN.Point3d point)
        {
            // Downstream cells are optional, and when they are disabled nothing is added to the
            // builder.
            if (!BlockGroup.Properties.Settings.Default.userEnableDownstreamCell)
                return;

            int closestSide = ElementUtility.GetClosestSideToPoint(Element, point);
            Bentley.Interop.MicroStationDGN.Element element = Element;
            if (element.IsComplexStringElement()) //if complex string get closest child
            {
                element = Common.ElementUtility.GetClosestElementToPoint(element.AsComplexStringElement(), point);
            }

            double Spacing = BlockGroup.Properties.Settings.Default.userUpstreamSpacing;
            // Downstream spacing is negated before the side factor is applied, in both the regular
            // and the custom case.
            double downSpacing = -BlockGroup.Properties.Settings.Default.userDownstreamSpacing;
            double CenterOffset = BlockGroup.Properties.Settings.Default.userDownstreamOffset;

            // CustomOffset Code
            if (BlockGroup.Properties.Settings.Default.userCustomDownstreamDraw)
            {
                Spacing = BlockGroup.Properties.Settings.Default.customUpstreamSpacing;
                downSpacing = -BlockGroup.Properties.Settings.Default.customDownstreamSpacing;
                CenterOffset = BlockGroup.Properties.Settings.Default.customDownstreamOffset;
            }

            // For example, a downstream spacing of 3.0 becomes -3.0 above. With a side factor of 1
            // it stays -3.0, and with -1 it becomes 3.0. Upstream spacing is passed unscaled.
            downSpacing = closestSide * downSpacing;

            BlockGroup.PositionAndDrawCell pdc = new BlockGroup.PositionAndDrawCell(
                point, Element,
                BlockGroup.CellJustification.CellPosition.Downstream,
                CenterOffset,
                Spacing,
                downSpacing);

            // A custom cell name overrides the regular downstream cell when the custom downstream
            // flag is set.
            ebuilders.CellName = BlockGroup.Properties.Settings.Default.userDownstreamCell;

            if (BlockGroup.Properties.Settings.Default.userCustomDownstreamDraw)
            {
                ebuilders.CellName = BlockGroup.Properties.Settings.Default.userCustomDownstreamCellName;
            }

            // This uses the same style dispatch as the center cell, and an unsupported style
            // throws.
            if (BlockGroup.SpacingStyle.IsOnce)
            {
                pdc.DrawOnce(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsEndPoints)
            {
                pdc.DrawEndPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsVertex)
            {
                pdc.DrawVertexPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else if (BlockGroup.SpacingStyle.IsIncrement || BlockGroup.SpacingStyle.IsEven || BlockGroup.SpacingStyle.IsMaxSpacing)
            {
                pdc.DrawDistributedPoints(
                    new BlockGroup.PositionAndDrawCell.CellGenerator(ebuilders.CellGenerator),
                    new BlockGroup.PositionAndDrawCell.PointProjectionSingle(BlockGroup.Transform.pointprojection)
                    );
            }
            else
                throw new Exception("Not implemened");
        }
        /// <summary>
        ///  
        /// </summary>
        /// <param name="elementId"></param>
        /// <returns></returns>
        public static Bentley.Interop.MicroStationDGN.Element GetElementByElementId(MSDGN.ElementId elementId)
        {
            InteropEle.Element element = null;

            try //to find element in active model
            {
                // If the lookup in the active model throws, control goes to the attachment search
                // in the catch block.
                long elementID = (long)elementId;
                element = BlockGroup.Program.microstation.ActiveModelReference.GetElementByID64(elementID);
            }
            catch //handle case if in attachment
            {
                // This is reached only when the active-model lookup throws. A null result without
                // an exception is returned as it is, without searching attachments.
                InteropEle.Attachments atts = BlockGroup.Program.microstation.ActiveModelReference.Attachments;

                if (atts == null)
                    return null;

                foreach (InteropEle.Attachment theAttachment in atts)
                {
                    try
                    {
                        // An attachment whose lookup throws is skipped, and the first non-null
                        // match ends the search.
                        element = theAttachment.GetElementByID64((long)elementId);
                        if (element != null)
                            break;
                    }
                    catch
                    {
                    }
                }
            }

            // Null when neither the active model nor any attachment yields the ID.
            return element;
        }
    }
}
