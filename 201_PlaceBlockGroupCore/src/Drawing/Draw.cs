/*
 * Places AutoCAD block references along a chosen curve for three roles: upstream, center and
 * downstream. Each role can sit on its own offset curve. A caller builds Draw with the three
 * candidate block lists, sets CurveEntity, the picked and selected end points, the offset curves
 * and SpacingAmount, then calls DrawBlocks. DrawBlocks copies the chosen blocks, fixes the
 * buffered start and end points, and hands off to the routine for the configured spacing style.
 * Those routines turn distances along a curve into a point and tangent, pass them through
 * PositionFunc to the per-role draw methods, and collect each placed ID in objIdCollection for the
 * optional group; Direction, recomputed from BeginPoint and EndPoint on every read, flips the sign
 * of spacings, buffers and angles throughout.
 */
using System;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Common;
using System.Collections.ObjectModel;
using Exception = System.Exception;

namespace PlaceBlockGroupCore.Drawing
{
    public class Draw
    {
        /// <summary>
        /// Per-role state for the increment walk. It holds the curve the role's blocks go on, the
        /// selected end points (sp, ep) and buffered end points (ActualSp, ActualEp) projected onto
        /// that curve, and the current distance along it. It also holds the two flags that
        /// PlaceBlockRules writes back through ref.
        /// </summary>
        public struct PlaceemntVariables
        {
            public Curve curve;
            public Point3d sp;
            public Point3d ActualSp;
            public Point3d ep;
            public Point3d ActualEp;
            public double distance;
            public bool placeBlock;
            public bool exit;
        }

        /// <summary>
        /// Receives a point on a curve and the curve's first derivative there. The three Draw*Block
        /// methods match it, so the distance routines can place any role without knowing which one.
        /// </summary>
        public delegate void PositionFunc(Point3d point, Vector3d firstDerivative);

        /// <summary>
        /// Buffered start and end on CurveEntity, set by SetActualStartingAndEndingPoints. The
        /// Actual*Offset points are these projected onto each offset curve. The plain *Offset
        /// points are the selected curve ends projected the same way.
        /// </summary>
        private Point3d ActualStartingPoint { get; set; }
        private Point3d ActualEndingPoint { get; set; }
        private Point3d ActualUpstreamOffsetStartPoint { get; set; }
        private Point3d ActualUpstreamOffsetEndPoint { get; set; }
        private Point3d UpstreamOffsetStartPoint { get; set; }
        private Point3d UpstreamOffsetEndPoint { get; set; }
        private Point3d ActualCenterOffsetStartPoint { get; set; }
        private Point3d ActualCenterOffsetEndPoint { get; set; }
        private Point3d CenterOffsetStartPoint { get; set; }
        private Point3d CenterOffsetEndPoint { get; set; }
        private Point3d ActualDownstreamOffsetStartPoint { get; set; }
        private Point3d ActualDownstreamOffsetEndPoint { get; set; }
        private Point3d DownstreamOffsetStartPoint { get; set; }
        private Point3d DownstreamOffsetEndPoint { get; set; }
        /// <summary>
        /// IDs of the block references placed during the current DrawBlocks run. DrawBlocks
        /// replaces it with an empty collection, and GraphicGroup puts its contents into the new
        /// group.
        /// </summary>
        private ObjectIdCollection objIdCollection { get; set; }

        public Block UpStreamBlock
        {
            get
            {
                // With userCustomCenterDraw set, the custom upstream name replaces the regular
                // setting. The name must match a Block's Name exactly. With no match this returns
                // null, and every caller then skips the upstream block.
                var cellName = Properties.Settings.Default.userCustomCenterDraw? Properties.Settings.Default.userCustomUpstreamCellName : Properties.Settings.Default.userUpstreamCell;
                return UpStreamBlockCollection.FirstOrDefault(x => x.Name.Equals(cellName));
            }
        }

        public string UpstreamBlockPlacement
        {
            get { return Properties.Settings.Default.userUpstreamCellPlacement; }
        }

        /// <summary>
        /// Only its sign is read, by GetNormalAngle. Zero or more turns upstream blocks a further
        /// half turn compared with a negative value.
        /// </summary>
        public double UpstreamOffset { get; set; }

        public double UpstreamSpacing
        {
            get { return Properties.Settings.Default.userUpstreamSpacing; }
        }

        /// <summary>
        /// When set, upstream blocks are placed on this curve and the start and end points are
        /// projected onto it. When null they go on CurveEntity.
        /// </summary>
        public Curve UpstreamBlockOffsetCurve { get; set; }

        public Block CenterBlock
        {
            get
            {
                var cellName = Properties.Settings.Default.userCustomCenterDraw ? Properties.Settings.Default.userCustomCenterCellName : Properties.Settings.Default.userCenterCell;
                return CenterBlockCollection.FirstOrDefault(x => x.Name.Equals(cellName));
            }
        }

        public double CenterOffset { get; set; }
        public Curve CenterBlockOffsetCurve { get; set; }

        public Block DownstreamBlock
        {
            get
            {
                var cellName = Properties.Settings.Default.userCustomCenterDraw ? Properties.Settings.Default.userCustomDownstreamCellName : Properties.Settings.Default.userDownstreamCell;
                return DownStreamBlockCollection.FirstOrDefault(x => x.Name.Equals(cellName));
            }
        }

        public string DownstreamBlockPlacement
        {
            get { return Properties.Settings.Default.userDownstreamCellPlacement; }
        }

        public double DownstreamOffset { get; set; }

        public double DownstreamSpacing
        {
            get { return Properties.Settings.Default.userDownstreamSpacing; }
        }

        public Curve DownstreamBlockOffsetCurve { get; set; }

        /// <summary>
        /// The user's picked points. Their order along CurveEntity sets Direction, and
        /// SetActualStartingAndEndingPoints starts from them.
        /// </summary>
        public Point3d BeginPoint { get; set; }
        public Point3d EndPoint { get; set; }

        public double BeginPointBufferDistance
        {
            get { return Properties.Settings.Default.userBeginBuffer; }
        }

        public double EndPointBufferDistance
        {
            get { return Properties.Settings.Default.userEndBuffer; }
        }

        /// <summary>
        /// Compared as a string in SetActualStartingAndEndingPoints to decide which styles get
        /// buffers. DrawBlocks chooses the routine from the SpacingStyle flags instead.
        /// </summary>
        public string SpacingType
        {
            get { return Properties.Settings.Default.userSpacingStyle; }
        }

        /// <summary>
        /// Not fixed for a run. DrawBlocksByIncrement negates it for the "-" direction, and
        /// DrawBlocksByMaxSpacing overwrites it with an evened-out spacing; both changes stay in
        /// the property.
        /// </summary>
        public double SpacingAmount { get; set; }

        public double Angle
        {
            get { return Properties.Settings.Default.userAngle; }
        }

        public string JustificationBlock
        {
            get { return Properties.Settings.Default.userJustificationCell; }
        }

        public string JustificationPlacement
        {
            get { return "origin"; }
        }

        public Curve CurveEntity { get; set; }
        /// <summary>
        /// Used as the start and end when the picked points fail the distance check. They are also
        /// the outer limits that PlaceBlockRules compares against.
        /// </summary>
        public Point3d SelectedCurveStartingPoint { get; set; }
        public Point3d SelectedCurveEndingPoint { get; set; }

        public double UpstreamDistanceToPointOnCurve { get; set; }
        public double CenterDistanceToPointOnCurve { get; set; }
        public double DownstreamDistanceToPointOnCurve { get; set; }

        /// <summary>
        /// The anchor DrawBlocksOnce places its set of blocks around. Each offset is measured from
        /// the point closest to it on the target curve.
        /// </summary>
        public Point3d PointOnUserSelectedCurve { get; set; }

        /// <summary>
        /// Constant false. DrawBlocks decides on grouping from the userEnableGrouping setting
        /// instead.
        /// </summary>
        public bool GroupingEnabled
        {
            get
            {
                return false;
            }
        }


        private ObservableCollection<Block> UpStreamBlockCollection { get; set; }
        private ObservableCollection<Block> CenterBlockCollection { get; set; }
        private ObservableCollection<Block> DownStreamBlockCollection { get; set; }

        /// <summary>
        /// Items are copied into new collections. Later adds or removals on the caller's
        /// collections therefore do not change which blocks the name lookups can find.
        /// </summary>
        public Draw(ObservableCollection<Block> upstreamBlocks,
            ObservableCollection<Block> centerBlocks,
            ObservableCollection<Block> downstreamBlocks)
        {
            UpStreamBlockCollection = new ObservableCollection<Block>();
            CenterBlockCollection = new ObservableCollection<Block>();
            DownStreamBlockCollection = new ObservableCollection<Block>();

            foreach (var b in upstreamBlocks)
                UpStreamBlockCollection.Add(b);

            foreach (var b in centerBlocks)
                CenterBlockCollection.Add(b);

            foreach (var b in downstreamBlocks)
                DownStreamBlockCollection.Add(b);

        }

        /// <summary>
        /// Compares how far BeginPoint and EndPoint lie along CurveEntity; "-" means the walk runs
        /// toward the curve start. Example: begin at 80 and end at 20 gives "-", and equal
        /// distances give "+". CurveEntity must be set before any read.
        /// </summary>
        private string Direction
        {
            get
            {
                var begindist = CurveEntity.GetDistAtPoint(BeginPoint);
                var enddist = CurveEntity.GetDistAtPoint(EndPoint);
                if (begindist > enddist) return "-";
                return "+";
            }
        }

        /// <summary>
        /// Upstream and downstream blocks are copied only when their enable settings are on; the
        /// center block is copied whenever one is found. Each SpacingStyle flag is tested
        /// separately. Grouping runs last so it sees the IDs every routine collected.
        /// </summary>
        public void DrawBlocks()
        {
            objIdCollection = new ObjectIdCollection();

            if (UpStreamBlock != null && Properties.Settings.Default.userEnableUpstreamCell)
                UpStreamBlock.CopyBlockToLocal();

            if (CenterBlock != null)
                CenterBlock.CopyBlockToLocal();

            if (DownstreamBlock != null && Properties.Settings.Default.userEnableDownstreamCell)
                DownstreamBlock.CopyBlockToLocal();

            // Returns early only when CurveEntity is null. The increment, even, max spacing and
            // once routines all read the Actual points this call sets.
            if (!SetActualStartingAndEndingPoints()) return;

            if (SpacingStyle.IsIncrement)
                DrawBlocksByIncrement();

            if (SpacingStyle.IsEven)
                DrawBlocksEven();

            if (SpacingStyle.IsMaxSpacing)
                DrawBlocksByMaxSpacing();

            if (SpacingStyle.IsOnce)
                DrawBlocksOnce();

            if (SpacingStyle.IsEndPoints)
                DrawBlocksOnEndPoints();

            if (SpacingStyle.IsVertex)
                DrawBlocksOnEachVertex();

            if (Properties.Settings.Default.userEnableGrouping)
                GraphicGroup();
        }

        /// <summary>
        /// Looks for an unused name in the group dictionary, trying the base name and then the base
        /// name with suffixes 1 to 99. It then creates a selectable group, stores it under that
        /// name and fills it with objIdCollection.
        /// </summary>
        private void GraphicGroup()
        {
            var grpName = "UnnamedBlockGroup";

            using (Active.Document.LockDocument())
            {
                using (var trans = Active.Database.TransactionManager.StartTransaction())
                {
                    var groupDict = (DBDictionary)trans.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);

                    int suffix = 0;
                    var loop = false;

                    while (!loop)
                    {
                        try
                        {
                            // Trace: if "UnnamedBlockGroup" is taken, suffix 1 is tried on the
                            // next pass. Once suffix reaches 100 in a pass, the search stops with
                            // loop false, so no group is made.
                            if (groupDict.Contains(grpName))
                            {
                                loop = false;
                                Active.InfoMessage("Group name already exists, trying different name...");
                                suffix++;
                                grpName = "UnnamedBlockGroup" + suffix;
                            }
                            else
                            {
                                Active.InfoMessage("Found valid group name. Name: " + grpName);
                                loop = true;
                                break;
                            }
                            if (suffix >= 100)
                            {
                                Active.InfoMessage("Could not find a suitable group name, you will have to manually create the group.");
                                loop = false;
                                break;
                            }
                        }
                        catch (Exception ex)
                        {
                            loop = false;
                            Active.InfoMessage("Invalid group name, trying different name...");
                            LogUtility.LogEx(ex);
                        }
                    }

                    // loop is true only when the else branch found an unused name.
                    if (loop)
                    {
                        var newGroup = new Group("Block group with no name.", true);

                        // The dictionary was opened for read for the lookups. SetAt needs write
                        // access, so it is upgraded here.
                        groupDict.UpgradeOpen();
                        var dictID = groupDict.SetAt(grpName, newGroup);
                        // Registers the new group with the transaction so Commit saves it.
                        trans.AddNewlyCreatedDBObject(newGroup, true);
                        var bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                        var btr = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                        // Adds every collected ID, starting at the first position of the group.
                        newGroup.InsertAt(0, objIdCollection);
                        trans.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// Walks the center distance from the justification start in SpacingAmount steps. Each pass
        /// places a downstream block DownstreamSpacing behind the center, the center block, and an
        /// upstream block UpstreamSpacing ahead; PlaceBlockRules decides each placement, and while
        /// upstream is active the center also moves by UpstreamSpacing every pass. Example in "+":
        /// center starts at 10, DownstreamSpacing 3, UpstreamSpacing 2, SpacingAmount 20. Pass one
        /// places blocks at 7, 10 and 12, and the center moves to 12 and then 32; pass two places
        /// them at 29, 32 and 34.
        /// </summary>
        private void DrawBlocksByIncrement()
        {
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                // Both projections must run before the role variables below are filled, because
                // those variables read the projected points.
                this.DefineActualTerminalPoints();

                this.DefineOffsetTerminalPoints();

                var center = new PlaceemntVariables();

                center.distance = GetCenterBlockDistanceByBlockJustification();

                Console.WriteLine($"Center Distance: {center.distance}");

                // Makes every later += SpacingAmount walk toward the curve start in the "-"
                // direction.
                if (Direction.Equals("-"))
                    this.SpacingAmount *= -1;

                Console.WriteLine($"Spacing Amount After applying direction: {this.SpacingAmount}");

                // Each role defaults to CurveEntity with the selected and buffered points. It
                // switches to its offset curve and the points projected onto it when that curve
                // exists.
                var downstream = new PlaceemntVariables();

                downstream.curve = CurveEntity;
                downstream.sp = SelectedCurveStartingPoint;
                downstream.ActualSp = ActualStartingPoint;
                downstream.ep = SelectedCurveEndingPoint;
                downstream.ActualEp = ActualEndingPoint;

                if (DownstreamBlockOffsetCurve != null)
                {
                    downstream.curve = DownstreamBlockOffsetCurve;
                    downstream.sp = DownstreamOffsetStartPoint;
                    downstream.ActualSp = ActualDownstreamOffsetStartPoint;
                    downstream.ep = DownstreamOffsetEndPoint;
                    downstream.ActualEp = ActualDownstreamOffsetEndPoint;
                }

                center.curve = CurveEntity;
                center.sp = SelectedCurveStartingPoint;
                center.ActualSp = ActualStartingPoint;
                center.ep = SelectedCurveEndingPoint;
                center.ActualEp = ActualEndingPoint;

                if (CenterBlockOffsetCurve != null)
                {
                    center.curve = CenterBlockOffsetCurve;
                    center.sp = CenterOffsetStartPoint;
                    center.ActualSp = ActualCenterOffsetStartPoint;
                    center.ep = CenterOffsetEndPoint;
                    center.ActualEp = ActualCenterOffsetEndPoint;
                } 

                // Start point on the center curve. DrawBlockByCurveIncrement places by distance
                // alone, so this point only feeds its closest-point lookup.
                var sp = center.curve.GetPointAtDist(center.distance);

                var upstream = new PlaceemntVariables();

                upstream.curve = CurveEntity;
                upstream.sp = SelectedCurveStartingPoint;
                upstream.ActualSp = ActualStartingPoint;
                upstream.ep = SelectedCurveEndingPoint;
                upstream.ActualEp = ActualEndingPoint;

                if (UpstreamBlockOffsetCurve != null)
                {
                    upstream.curve = UpstreamBlockOffsetCurve;
                    upstream.sp = UpstreamOffsetStartPoint;
                    upstream.ActualSp = ActualUpstreamOffsetStartPoint;
                    upstream.ep = UpstreamOffsetEndPoint;
                    upstream.ActualEp = ActualUpstreamOffsetEndPoint;
                }

                // The loop stops when all three exit flags are set, or when the center distance
                // reaches or passes the curve's length.
                var loop = true;
                center.exit = false;
                upstream.exit = false;
                downstream.exit = false;
                center.placeBlock = false;
                upstream.placeBlock = false;
                downstream.placeBlock = false;

                while (loop)
                {
                    // A missing or disabled downstream block sets exit at once, so it cannot keep
                    // the loop running.
                    if (DownstreamBlock != null && Properties.Settings.Default.userEnableDownstreamCell)
                    {
                        if (!downstream.exit)
                        {
                            // Recomputed from the center on each pass rather than stepped
                            // separately, so the downstream block stays DownstreamSpacing from the
                            // current center.
                            downstream.distance = center.distance;

                            if (Direction.Equals("-"))
                                downstream.distance += DownstreamSpacing;
                            else
                                downstream.distance -= DownstreamSpacing;

                            Console.WriteLine($"downstream Distance: {downstream.distance}");
                            // Sets placeBlock for this distance, and sets exit once the distance
                            // has passed the end region.
                            PlaceBlockRules(ref downstream);

                            if (downstream.placeBlock)
                                this.DrawBlockByCurveIncrement(downstream.curve, downstream.distance, sp,
                                    this.DrawDownstreamBlock);
                        }
                        else
                            downstream.exit = true;
                    }
                    else
                        downstream.exit = true;

                    if (!center.exit)
                    {
                        PlaceBlockRules(ref center);

                        // The center block is drawn only when center.placeBlock is set. Only
                        // center.exit, set by PlaceBlockRules, stops further center passes.
                        if (center.curve != null && center.placeBlock)
                            this.DrawBlockByCurveIncrement(center.curve, center.distance, sp, this.DrawCenterBlock);
                    }
                    else
                        center.exit = true;

                    if (UpStreamBlock != null && Properties.Settings.Default.userEnableUpstreamCell)
                    {
                        if (!upstream.exit)
                        {
                            upstream.distance = center.distance;

                            if (Direction.Equals("-"))
                                upstream.distance -= UpstreamSpacing;
                            else
                                upstream.distance += UpstreamSpacing;

                            Console.WriteLine($"upstream Distance: {upstream.distance}");
                            PlaceBlockRules(ref upstream);
                            if (upstream.placeBlock)
                                this.DrawBlockByCurveIncrement(upstream.curve, upstream.distance, sp,
                                    this.DrawUpstreamBlock);

                            // This extra shift happens only while upstream is active and not
                            // exited. Enabling upstream blocks therefore widens each step by
                            // UpstreamSpacing.
                            if (Direction.Equals("-"))
                                center.distance -= UpstreamSpacing;
                            else
                                center.distance += UpstreamSpacing;
                        }
                        else
                            upstream.exit = true;
                    }
                    else
                        upstream.exit = true;

                    Console.WriteLine($"SpacingAmount: {SpacingAmount}");

                    // SpacingAmount already carries the direction sign from the negation above.
                    center.distance += SpacingAmount;

                    Console.WriteLine($"center Distance addign SpacingAmount: {center.distance}");

                    // The point lookup is skipped below zero. Only the high end of the curve ends
                    // the loop here. For "-", the exit flags end it instead.
                    if (center.distance >= 0 && center.distance < center.curve.GetDistAtPoint(center.curve.EndPoint))
                        sp = center.curve.GetPointAtDist(center.distance);
                    else if (center.distance >= 0)
                        loop = false;

                    if (downstream.exit && center.exit && upstream.exit)
                        loop = false;
                }

                trans.Commit();
            }
        }

        /// <summary>
        /// Places only center blocks. It fits as many whole SpacingAmount steps as it can between
        /// the buffered start and end, then splits the leftover length equally before the first
        /// block and after the last.
        /// </summary>
        private void DrawBlocksEven()
        {
            // The transaction is disposed in finally, whether or not Commit was reached.
            var trans = Active.Database.TransactionManager.StartTransaction();

            try
            {
                var curve = CurveEntity;
                var sp = ActualStartingPoint;
                var ep = ActualEndingPoint;
                var incrementDist = SpacingAmount;

                // Projects the buffered points onto the offset curves before the center offset
                // points are read below.
                GetOffsetsStartAndEndPoints();

                if (CenterBlockOffsetCurve != null)
                {
                    curve = CenterBlockOffsetCurve;
                    sp = ActualCenterOffsetStartPoint;
                    ep = ActualCenterOffsetEndPoint;

                }

                // The total is measured between sp and ep. A SpacingAmount of 0 makes the division produce
                // Infinity, and the int cast of that is undefined.
                var totalDist = Math.Abs(curve.GetDistAtPoint(ep) - curve.GetDistAtPoint(sp));

                var count = (int) (totalDist/incrementDist);

                var additionalStepCounts = count + 1;

                // Example: 100 units with a spacing of 30 gives count 3, four blocks, a remainder
                // of 10 and a lead-in of 5. The blocks sit 5, 35, 65 and 95 past sp.
                var remainingDist = totalDist - (count*incrementDist);
                var finalDist = remainingDist/2;

                // In "-", both the step and the lead-in become negative, so the walk runs from sp
                // back toward the curve start.
                if (Direction.Equals("-"))
                {
                    incrementDist *= -1;
                    finalDist *= -1;
                }

                var distOnCurve = curve.GetDistAtPoint(sp);
                distOnCurve += finalDist;

                Point3d point;

                for (var i = 0; i < additionalStepCounts; i++)
                {
                    point = curve.GetPointAtDist(distOnCurve);
                    var vector = curve.GetFirstDerivative(point);
                    DrawCenterBlock(point, vector);
                    distOnCurve += incrementDist;
                }

                trans.Commit();
            }
            finally
            {
                trans?.Dispose();
            }
        }

        /// <summary>
        /// Places only center blocks from the buffered start toward the buffered end, using the
        /// even spacing from GetEvenSpaceBetweenBlocks in place of SpacingAmount. In "+", a step
        /// past the end distance places a block only under the crossing test below, and the walk
        /// goes on until the distance leaves the curve. In "-", the first step past the end
        /// distance ends the walk.
        /// </summary>
        private void DrawBlocksByMaxSpacing()
        {
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {

                this.GetOffsetsStartAndEndPoints();

                var center = new PlaceemntVariables();

                center.curve = CurveEntity;
                center.sp = ActualStartingPoint;
                center.ep = ActualEndingPoint;

                if (CenterBlockOffsetCurve != null)
                {
                    center.curve = CenterBlockOffsetCurve;
                    center.sp = ActualCenterOffsetStartPoint;
                    center.ep = ActualCenterOffsetEndPoint;
                }

                center.distance = center.curve.GetDistAtPoint(center.sp);

                var sp = center.curve.GetPointAtDist(center.distance);

                // The spacing is computed over the length between sp and ep. In the "-" direction
                // it is made negative so the distance decreases.
                if (Direction.Equals("-"))
                    SpacingAmount = -1 * GetEvenSpaceBetweenBlocks(center.curve.GetDistAtPoint(center.sp) - center.curve.GetDistAtPoint(center.ep));
                else
                    SpacingAmount = GetEvenSpaceBetweenBlocks(center.curve.GetDistAtPoint(center.ep) - center.curve.GetDistAtPoint(center.sp));

                // Distance of the previous step, used on the step that crosses the end distance.
                double previousDist = 0;
                var loop = true;

                while (loop)
                {
                    if (Direction.Equals("-"))
                    {
                        // The step has passed the end. A block is placed at the current point only
                        // if the end lies strictly between the previous and current distances and
                        // the end minus the previous distance is at least the negative spacing.
                        // The walk then stops.
                        if (center.distance < center.curve.GetDistAtPoint(center.ep))
                        {
                            if (center.curve.GetDistAtPoint(center.ep) < previousDist
                                && center.curve.GetDistAtPoint(center.ep) > center.distance)
                            {
                                if (center.curve.GetDistAtPoint(center.ep) - previousDist >= SpacingAmount)
                                    DrawBlockByCurve(center.curve, 0, sp, DrawCenterBlock);
                            }

                            loop = false;
                        }
                        else
                        {
                            sp = center.curve.GetPointAtDist(center.distance);
                            DrawBlockByCurve(center.curve, 0, sp, DrawCenterBlock);
                        }
                    }
                    else
                    {
                        // Same crossing test for "+", with the gap compared as at most the
                        // spacing. This branch does not end the loop.
                        if (center.distance > center.curve.GetDistAtPoint(center.ep))
                        {
                            if (center.curve.GetDistAtPoint(center.ep) > previousDist
                                && center.curve.GetDistAtPoint(center.ep) < center.distance)
                            {
                                if (center.curve.GetDistAtPoint(center.ep) - previousDist <= SpacingAmount)
                                    DrawBlockByCurve(center.curve, 0, sp, DrawCenterBlock);
                            }
                        }
                        else
                            DrawBlockByCurve(center.curve, 0, sp, DrawCenterBlock);
                    }


                    previousDist = center.distance;
                    center.distance += SpacingAmount;

                    // Outside the range from 0 to the curve length, the point is not looked up and
                    // the walk ends.
                    if (center.distance >= 0 && center.distance < center.curve.GetDistAtPoint(center.curve.EndPoint))
                        sp = center.curve.GetPointAtDist(center.distance);
                    else
                        loop = false;
                }

                trans.Commit();
            }
        }

        /// <summary>
        /// For positive values, splits totalDistance into the fewest equal steps no longer than
        /// SpacingAmount. With SpacingAmount 25, a total of 75 divides evenly into 3 steps of 25; a
        /// total of 60 leaves 10 over, so it uses trunc(2.4) + 1 = 3 steps of 20. This reads
        /// SpacingAmount, so it must run before the caller overwrites that property with the
        /// result.
        /// </summary>
        private double GetEvenSpaceBetweenBlocks(double totalDistance)
        {
            if (totalDistance % SpacingAmount == 0)
                return totalDistance / Math.Truncate(totalDistance / SpacingAmount);

            return totalDistance / (Math.Truncate(totalDistance / SpacingAmount) + 1);
        }

        /// <summary>
        /// Places one set of blocks around PointOnUserSelectedCurve. The center block goes at the
        /// justification offset from the start distance, the downstream block DownstreamSpacing
        /// behind the picked point and the upstream block UpstreamSpacing ahead of it, with both
        /// signs swapped in "-". Side blocks use their offset curves when set.
        /// </summary>
        private void DrawBlocksOnce()
        {
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                // This style reads only the projected buffered points.
                this.DefineActualTerminalPoints();

                var distOnCurve = this.GetCenterBlockDistanceByBlockJustification();


                // DrawBlockByCurve adds the distance to the picked point's, so only the
                // justification's offset from the start distance is passed.
                if (CenterBlockOffsetCurve != null)
                    this.DrawBlockByCurve(CenterBlockOffsetCurve, distOnCurve - CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint), PointOnUserSelectedCurve, this.DrawCenterBlock);
                else
                    this.DrawBlockByCurve(CurveEntity, distOnCurve - CurveEntity.GetDistAtPoint(ActualStartingPoint), PointOnUserSelectedCurve, this.DrawCenterBlock);

                if (DownstreamBlock != null && Properties.Settings.Default.userEnableDownstreamCell)
                {
                    // Example: DownstreamSpacing 5 in "+" puts the downstream block 5 units toward
                    // the curve start from where the picked point projects.
                    var distance = -DownstreamSpacing;

                    if (Direction.Equals("-"))
                        distance = DownstreamSpacing;

                    if (DownstreamBlockOffsetCurve != null)
                        this.DrawBlockByCurve(DownstreamBlockOffsetCurve, distance, PointOnUserSelectedCurve, this.DrawDownstreamBlock);
                    else
                        this.DrawBlockByCurve(CurveEntity, distance, PointOnUserSelectedCurve, this.DrawDownstreamBlock);
                }

                if (UpStreamBlock != null && Properties.Settings.Default.userEnableUpstreamCell)
                {
                    var distance = UpstreamSpacing;

                    if (Direction.Equals("-"))
                        distance = -UpstreamSpacing;

                    if (UpstreamBlockOffsetCurve != null)
                        this.DrawBlockByCurve(UpstreamBlockOffsetCurve, distance, PointOnUserSelectedCurve, this.DrawUpstreamBlock);
                    else
                        this.DrawBlockByCurve(CurveEntity, distance, PointOnUserSelectedCurve, this.DrawUpstreamBlock);
                }
                
                trans.Commit();
            }
        }

        /// <summary>
        /// Places two center blocks, at the start and end of the center's curve itself; BeginPoint,
        /// EndPoint and the buffers play no part. With a distance of 0, the closest point to an end
        /// point is that end point.
        /// </summary>
        private void DrawBlocksOnEndPoints()
        {
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                if (CenterBlockOffsetCurve != null)
                {
                    DrawBlockByCurve(CenterBlockOffsetCurve, 0, CenterBlockOffsetCurve.StartPoint, this.DrawCenterBlock);
                    DrawBlockByCurve(CenterBlockOffsetCurve, 0, CenterBlockOffsetCurve.EndPoint, this.DrawCenterBlock);
                }
                else
                {
                    DrawBlockByCurve(CurveEntity, 0, CurveEntity.StartPoint, this.DrawCenterBlock);
                    DrawBlockByCurve(CurveEntity, 0, CurveEntity.EndPoint, this.DrawCenterBlock);
                }

                trans.Commit();
            }
        }

        /// <summary>
        /// Places a center block at every vertex of the center's curve, but only when that curve is
        /// a Polyline. For other curve types, or when there is no CurveEntity, it places nothing
        /// and starts no transaction.
        /// </summary>
        private void DrawBlocksOnEachVertex()
        {
            if (CurveEntity == null) return;

            var curve = CurveEntity;

            if (CenterBlockOffsetCurve != null)
                curve = CenterBlockOffsetCurve;

            var poly = curve as Polyline;

            if (poly == null) return;

            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                for(var i = 0; i < poly.NumberOfVertices; i++)
                {
                    DrawBlockByCurve(curve, 0, poly.GetPoint3dAt(i), this.DrawCenterBlock);
                }

                trans.Commit();
            }
        }

        /// <summary>
        /// Gives the center distance when the justification is set on a side block's edge. The
        /// block's extent along X is added from actPoint (negated as max-X when factor &lt; 0),
        /// then factor × spacing is subtracted. If the distance falls off the curve, the
        /// unclamped distance is used.
        /// </summary>
        private double GetDistToCenterPoint(Curve curve, Block block, Point3d actPoint, double spacing, double factor)
        {
            double blockOffsets = 0;
            var point = new Point3d(0, 0, 0);
            var centerExtentsDistance = BlockExtentsDistanceToMinPointFromOrigin(block);

            // Example: actPoint at 10, max X 4, spacing 3 and factor -1 give 10 - 4 + 3 = 9. With
            // min X -2 and factor 1, the same point gives 10 + 2 - 3 = 9.
            if (factor < 0)
            {
                centerExtentsDistance = -BlockExtentsDistanceToMaxPointFromOrigin(block);
            }
            
            try
            {
                // If GetDistAtPoint throws, blockOffsets stays 0 and the result is just -factor ×
                // spacing.
                blockOffsets = curve.GetDistAtPoint(actPoint) + centerExtentsDistance;
                point = curve.GetPointAtDist(blockOffsets);
            }
            catch
            {
            }

            return blockOffsets - (factor * spacing);
        }

        /// <summary>
        /// Returns the center distance that the increment and once styles start from, chosen by the
        /// justification block and edge. From a start distance of 10: justifying on the downstream
        /// block with no edge and DownstreamSpacing 3 gives 13, which the increment walk turns back
        /// into a downstream block at 10. Justifying on the upstream block with UpstreamSpacing 2
        /// gives 8, which puts the upstream block at 10. Distances are measured on the side block's
        /// offset curve when it has one.
        /// </summary>
        private double GetCenterBlockDistanceByBlockJustification()
        {
            double actDist = 0;

            if (JustificationBlockType.IsDownstreamBlock)
            {
                if (JustificationEdgeType.IsUpstreamEdge)
                {
                    if (DownstreamBlockOffsetCurve != null)
                        actDist = GetDistToCenterPoint(DownstreamBlockOffsetCurve, DownstreamBlock,
                            ActualDownstreamOffsetStartPoint, DownstreamSpacing, -1);
                    else
                        actDist = GetDistToCenterPoint(CurveEntity, DownstreamBlock, ActualStartingPoint,
                            DownstreamSpacing, -1);
                }
                else if (JustificationEdgeType.IsDownstreamEdge)
                {
                    if (DownstreamBlockOffsetCurve != null)
                        actDist = GetDistToCenterPoint(DownstreamBlockOffsetCurve, DownstreamBlock,
                            ActualDownstreamOffsetStartPoint, DownstreamSpacing, 1);
                    else
                        actDist = GetDistToCenterPoint(CurveEntity, DownstreamBlock, ActualStartingPoint, DownstreamSpacing,
                            1);
                }
                else
                {
                    if (DownstreamBlockOffsetCurve != null)
                        actDist = DownstreamBlockOffsetCurve.GetDistAtPoint(ActualDownstreamOffsetStartPoint) +
                                  DownstreamSpacing;
                    else
                        actDist = CurveEntity.GetDistAtPoint(ActualStartingPoint) + DownstreamSpacing;
                }
            }
            else if(JustificationBlockType.IsUpstreamBlock)
            {
                if (JustificationEdgeType.IsUpstreamEdge)
                {
                    if (UpstreamBlockOffsetCurve != null)
                        actDist = GetDistToCenterPoint(UpstreamBlockOffsetCurve, UpStreamBlock,
                            ActualUpstreamOffsetStartPoint, UpstreamSpacing, -1);
                    else
                        actDist = GetDistToCenterPoint(CurveEntity, UpStreamBlock, ActualStartingPoint, UpstreamSpacing, -1);

                }
                else if (JustificationEdgeType.IsDownstreamEdge)
                {
                    if (UpstreamBlockOffsetCurve != null)
                        actDist = GetDistToCenterPoint(UpstreamBlockOffsetCurve, UpStreamBlock,
                            ActualUpstreamOffsetStartPoint, UpstreamSpacing, 1);
                    else
                        actDist = GetDistToCenterPoint(CurveEntity, UpStreamBlock, ActualStartingPoint, UpstreamSpacing, 1);

                }
                else
                {
                    if (UpstreamBlockOffsetCurve != null)
                        actDist = UpstreamBlockOffsetCurve.GetDistAtPoint(ActualUpstreamOffsetStartPoint) -
                                  UpstreamSpacing;
                    else
                        actDist = CurveEntity.GetDistAtPoint(ActualStartingPoint) - UpstreamSpacing;
                }
                
            }
            else
            {
                // Center justification on an edge moves the start by the block's X extent: back by
                // max X for the upstream edge, forward by the absolute min X for the downstream
                // edge. Example: a start of 10 with max X 1.5 gives 8.5.
                if (JustificationEdgeType.IsUpstreamEdge)
                {
                    if (CenterBlockOffsetCurve != null)
                        actDist = CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint) -
                                  BlockExtentsDistanceToMaxPointFromOrigin(CenterBlock);
                    else
                        actDist = CurveEntity.GetDistAtPoint(ActualStartingPoint) -
                                  BlockExtentsDistanceToMaxPointFromOrigin(CenterBlock);
                }
                else if (JustificationEdgeType.IsDownstreamEdge)
                {
                    if (CenterBlockOffsetCurve != null)
                        actDist = CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint) +
                                  BlockExtentsDistanceToMinPointFromOrigin(CenterBlock);
                    else
                        actDist = CurveEntity.GetDistAtPoint(ActualStartingPoint) +
                                  BlockExtentsDistanceToMinPointFromOrigin(CenterBlock);

                }
                else
                {
                    if (CenterBlockOffsetCurve != null)
                        actDist = CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint);
                    else
                        actDist = CurveEntity.GetDistAtPoint(ActualStartingPoint);
                }
            }


            return actDist;
        }

        /// <summary>
        /// Absolute X of the max corner of the block's extents when inserted at the origin; 0 when
        /// the name is not in the block table. Example: a MaxPoint.X of -1 gives 1.
        /// </summary>
        private double BlockExtentsDistanceToMaxPointFromOrigin(Block block)
        {
            Extents3d extents = new Extents3d();
            var foundBlock = GetBlockExtents(block, ref extents);
            if (!foundBlock)
            {
                return 0;
            }
            var centerPoint = new Point3d(0, 0, 0);
            var distOriginToMaxPointX = centerPoint.X - extents.MaxPoint.X;

            if (distOriginToMaxPointX < 0)
                distOriginToMaxPointX = -1 * distOriginToMaxPointX;
            return distOriginToMaxPointX;
        }

        /// <summary>
        /// Returns the absolute X of the block's min extent, measured from an insertion at the
        /// origin. Returns 0 when the block is not defined in the drawing.
        /// </summary>
        private double BlockExtentsDistanceToMinPointFromOrigin(Block block)
        {
            Extents3d extents = new Extents3d();
            var foundBlock = GetBlockExtents(block, ref extents);
            if (!foundBlock)
            {
                return 0;
            }
            var centerPoint = new Point3d(0, 0, 0);
            var distMaxPointXToOrigin = extents.MinPoint.X - centerPoint.X;
            
            // Example: a MinPoint.X of -2.5 gives 2.5.
            if (distMaxPointXToOrigin < 0)
                distMaxPointXToOrigin = -1 * distMaxPointXToOrigin;
            return distMaxPointXToOrigin;
        }

        /// <summary>
        /// Builds a temporary BlockReference at the origin to read GeometricExtents of the named
        /// definition; that reference is never added to the database. Returns true when the block
        /// table has the name; otherwise extents keeps the value passed in.
        /// </summary>
        private bool GetBlockExtents(Block block,ref Extents3d extents)
        {
            using (Active.Document.LockDocument())
            {
                using (var tr = Active.Database.TransactionManager.StartTransaction())
                {
                    BlockTable bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);

                    if (bt.Has(block.Name))
                    {
                        using (BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[block.Name], OpenMode.ForRead))
                        {
                            var br = new BlockReference(new Point3d(0, 0, 0), btr.ObjectId);
                            extents = br.GeometricExtents;
                            return true;
                        }
                    }

                    tr.Commit();
                }
            }
            return false;
        }

        /// <summary>
        /// Treats distance as measured from the curve start, and places a block only when it is at
        /// most the curve's length. The point argument goes only into a closest-point lookup and
        /// does not move the block.
        /// </summary>
        private void DrawBlockByCurveIncrement(Curve curve, double distance, Point3d point, PositionFunc func)
        {
            var closestPointOnCurve = curve.GetClosestPointTo(point, false);
            var curveDist = curve.GetDistAtPoint(curve.EndPoint);
            var startPoint = curve.GetDistAtPoint(closestPointOnCurve);


            if (curveDist >= distance)
            {
                var pointOnCurve = curve.GetPointAtDist(distance);
                var vector = curve.GetFirstDerivative(pointOnCurve);
                func(pointOnCurve, vector);
            }
        }


        /// <summary>
        /// Here distance is relative to where point projects onto the curve. Example: if point
        /// projects at 40 and distance is -5, the block goes at 35. The length check compares the
        /// relative distance, not the sum, with the curve length.
        /// </summary>
        private void DrawBlockByCurve(Curve curve, double distance, Point3d point, PositionFunc func)
        {
            var closestPointOnCurve = curve.GetClosestPointTo(point, false);
            var curveDist = curve.GetDistAtPoint(curve.EndPoint);
            var startPoint = curve.GetDistAtPoint(closestPointOnCurve);

            if (curveDist >= distance)
            {
                var pointOnCurve = curve.GetPointAtDist(distance + curve.GetDistAtPoint(closestPointOnCurve));
                var vector = curve.GetFirstDerivative(pointOnCurve);
                func(pointOnCurve, vector);
            }
        }

        /// <summary>
        /// Does nothing when no upstream block is found. PlaceBlock writes the new reference's ID
        /// back through blockRefId, and that ID joins objIdCollection for grouping.
        /// </summary>
        private void DrawUpstreamBlock(Point3d point, Vector3d firstDerivative)
        {
            if (UpStreamBlock == null)
                return;

            var angle = GetFinalBlockAngle(UpstreamOffset, firstDerivative);
            ObjectId blockRefId = default(ObjectId);
            UpStreamBlock.PlaceBlock(point, angle, ref blockRefId);
            objIdCollection.Add(blockRefId);
        }

        /// <summary>
        /// Same pattern as DrawUpstreamBlock, using CenterOffset for the angle.
        /// </summary>
        private void DrawCenterBlock(Point3d point, Vector3d firstDerivative)
        {
            if (CenterBlock == null)
                return;

            var angle = GetFinalBlockAngle(CenterOffset, firstDerivative);
            ObjectId blockRefId = default(ObjectId);
            CenterBlock.PlaceBlock(point, angle, ref blockRefId);
            objIdCollection.Add(blockRefId);
        }

        private void DrawDownstreamBlock(Point3d point, Vector3d firstDerivative)
        {
            if (DownstreamBlock == null)
                return;

            var angle = GetFinalBlockAngle(DownstreamOffset, firstDerivative);
            ObjectId blockRefId = default(ObjectId);
            DownstreamBlock.PlaceBlock(point, angle, ref blockRefId);
            objIdCollection.Add(blockRefId);
        }

        /// <summary>
        /// currentAngle is the tangent's direction, negated. The relative type uses GetNormalAngle,
        /// the perpendicular type turns that a further quarter turn, and any other type uses the
        /// Angle setting in degrees. A half turn is then added in the "-" direction or when
        /// CurveEntity is a Line. Example: a tangent of (1,0) gives 0; with offset 0, relative
        /// gives -π/2 and perpendicular gives -π, and a Line adds π to either.
        /// </summary>
        private double GetFinalBlockAngle(double offset, Vector3d firstDerivative)
        {
            var angle = 0.0;
            var currentAngle = -Math.Atan2(firstDerivative.Y, firstDerivative.X);

            if (AngleType.IsRelative)
            {
                angle = GetNormalAngle(offset, currentAngle);
            }
            else if (AngleType.IsPerpendicular)
            {
                angle = GetNormalAngle(offset, currentAngle);
                angle = MakePerpendicular(offset, angle);
            }
            else
            {
                // Example: an Angle of 90 converts to π/2.
                angle = Angle * (Math.PI / 180);
            }

            if (Direction.Equals("-") || CurveEntity is Line)
                angle += Math.PI;

            return angle;
        }

        /// <summary>
        /// Example: an angle of 0.5 with offset 2 gives π/2 - 0.5 - π ≈ -2.07; with offset -2 it
        /// gives ≈ 1.07.
        /// </summary>
        private double GetNormalAngle(double offset, double angle)
        {
            if (offset >= 0)
                return (((Math.PI) / 2) - angle - Math.PI);

            return (((Math.PI) / 2) - angle);
        }

        /// <summary>
        /// Subtracts a quarter turn from angle.
        /// </summary>
        private double MakePerpendicular(double offset, double angle)
        {
            return angle - ((Math.PI) / 2);
        }

        /// <summary>
        /// Rounds the distance and four curve distances to 4 decimals, so values that agree to that
        /// precision compare equal. In "+", a distance inside the buffered range is placed. One
        /// between the selected start and the buffered start, or before the selected start, is
        /// skipped and the walk continues; one between the buffered and selected end, or past the
        /// selected end, is skipped and sets exit. Example with selected 0 to 100 and buffered 5 to
        /// 95: 3 continues, 95.00001 is placed and 97 exits.
        /// </summary>
        private void PlaceBlockRules(ref PlaceemntVariables placevars)
        {

            var roundedDist = Math.Round(placevars.distance, 4, MidpointRounding.AwayFromZero);
            var polyActualStartDist = Math.Round(placevars.curve.GetDistAtPoint(placevars.ActualSp), 4, MidpointRounding.AwayFromZero);
            var polyActualEndDist = Math.Round(placevars.curve.GetDistAtPoint(placevars.ActualEp), 4, MidpointRounding.AwayFromZero);
            var polySelectedStartDist = Math.Round(placevars.curve.GetDistAtPoint(placevars.sp), 4, MidpointRounding.AwayFromZero);
            var polySelectedEndDist = Math.Round(placevars.curve.GetDistAtPoint(placevars.ep), 4, MidpointRounding.AwayFromZero);

            // In "-", the buffered start is the larger distance. A distance from the buffered end
            // up to the buffered start is placed, and one above the buffered start keeps the walk
            // going. One below the buffered end and at or above the selected start sets exit.
            if (Direction.Equals("-"))
            {
                if (roundedDist > polyActualStartDist && roundedDist <= polySelectedEndDist)
                {
                    placevars.placeBlock = false;
                    placevars.exit = false;
                }
                else if (roundedDist < polyActualEndDist && roundedDist >= polySelectedStartDist)
                {
                    placevars.placeBlock = false;
                    placevars.exit = true;
                }
                else if (roundedDist <= polyActualStartDist && roundedDist >= polyActualEndDist)
                {
                    placevars.placeBlock = true;
                    placevars.exit = false;
                }
                else if (roundedDist > polySelectedEndDist)
                {
                    placevars.placeBlock = false;
                    placevars.exit = false;
                }
                else
                {
                    placevars.placeBlock = false;
                    placevars.exit = true;
                }
            }
            else
            {
                if (roundedDist < polyActualStartDist && roundedDist >= polySelectedStartDist)
                {
                    placevars.placeBlock = false;
                    placevars.exit = false;
                }
                else if (roundedDist > polyActualEndDist && roundedDist <= polySelectedEndDist)
                {
                    placevars.placeBlock = false;
                    placevars.exit = true;
                }
                else if (roundedDist >= polyActualStartDist && roundedDist <= polyActualEndDist)
                {
                    placevars.placeBlock = true;
                    placevars.exit = false;
                }
                else if (roundedDist < polySelectedStartDist)
                {
                    placevars.placeBlock = false;
                    placevars.exit = false;
                }
                else
                {
                    placevars.placeBlock = false;
                    placevars.exit = true;
                }
            }

            

        }

        /// <summary>
        /// Projects the buffered start and end onto each offset curve that is set, making the same
        /// assignments as DefineActualTerminalPoints.
        /// </summary>
        private void GetOffsetsStartAndEndPoints()
        {
            if (UpstreamBlockOffsetCurve != null)
            {
                ActualUpstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(ActualStartingPoint, false);
                ActualUpstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(ActualEndingPoint, false);
            }

            if (CenterBlockOffsetCurve != null)
            {
                ActualCenterOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(ActualStartingPoint, false);
                ActualCenterOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(ActualEndingPoint, false);
            }

            if (DownstreamBlockOffsetCurve != null)
            {
                ActualDownstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(ActualStartingPoint, false);
                ActualDownstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(ActualEndingPoint, false);
            }

        }

        /// <summary>
        /// Projects the selected, unbuffered curve ends onto each offset curve that is set. The
        /// increment walk uses these as each role's sp and ep.
        /// </summary>
        private void DefineOffsetTerminalPoints()
        {
            if (DownstreamBlockOffsetCurve != null)
            {
                DownstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveStartingPoint, false);
                DownstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveEndingPoint, false);
            }

            if (CenterBlockOffsetCurve != null)
            {
                CenterOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(SelectedCurveStartingPoint, false);
                CenterOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(SelectedCurveEndingPoint, false);
            }


            if (UpstreamBlockOffsetCurve != null)
            {
                UpstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveStartingPoint, false);
                UpstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(SelectedCurveEndingPoint, false);
            }

        }

        private void DefineActualTerminalPoints()
        {
            if (DownstreamBlockOffsetCurve != null)
            {
                ActualDownstreamOffsetStartPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(ActualStartingPoint, false);
                ActualDownstreamOffsetEndPoint = DownstreamBlockOffsetCurve.GetClosestPointTo(ActualEndingPoint, false);
            }

            if (CenterBlockOffsetCurve != null)
            {
                ActualCenterOffsetStartPoint = CenterBlockOffsetCurve.GetClosestPointTo(ActualStartingPoint, false);
                ActualCenterOffsetEndPoint = CenterBlockOffsetCurve.GetClosestPointTo(ActualEndingPoint, false);
            }


            if (UpstreamBlockOffsetCurve != null)
            {
                ActualUpstreamOffsetStartPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(ActualStartingPoint, false);
                ActualUpstreamOffsetEndPoint = UpstreamBlockOffsetCurve.GetClosestPointTo(ActualEndingPoint, false);
            }
        }

        /// <summary>
        /// Returns false only when CurveEntity is null. A picked point is kept when its distance
        /// along the curve is not negative; otherwise the selected curve end is used. The begin
        /// buffer then moves the start inward for the Increment, Max Spacing and Once styles, and
        /// the end buffer moves the end inward for Increment and Max Spacing only. Example in "+":
        /// a begin point at 10 with a buffer of 2 becomes 12, and an end point at 90 with a buffer
        /// of 3 becomes 87; in "-", a begin point at 90 becomes 88 and an end point at 10 becomes
        /// 13.
        /// </summary>
        private bool SetActualStartingAndEndingPoints()
        {
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                if (CurveEntity == null) return false;

                if (this.CurveEntity.GetDistAtPoint(BeginPoint) >= 0)
                    ActualStartingPoint = BeginPoint;
                else
                    ActualStartingPoint = SelectedCurveStartingPoint;

                if (this.BeginPointBufferDistance > 0)
                {
                    if (SpacingType.Equals("Increment") || SpacingType.Equals("Max Spacing") ||
                          SpacingType.Equals("Once"))

                    {
                        var pointOnCurvCurveDist = CurveEntity.GetDistAtPoint(ActualStartingPoint);

                        if (Direction.Equals("-"))
                            pointOnCurvCurveDist -= BeginPointBufferDistance;
                        else
                            pointOnCurvCurveDist += BeginPointBufferDistance;

                        ActualStartingPoint = CurveEntity.GetPointAtDist(pointOnCurvCurveDist);
                    }
                }

                if (this.CurveEntity.GetDistAtPoint(EndPoint) >= 0)
                    ActualEndingPoint = EndPoint;
                else
                    ActualEndingPoint = SelectedCurveEndingPoint;

                if (this.EndPointBufferDistance > 0)
                {
                    if (SpacingType.Equals("Increment") || SpacingType.Equals("Max Spacing"))
                    {
                        var pointOnCurvCurveDist = CurveEntity.GetDistAtPoint(ActualEndingPoint);


                        if (Direction.Equals("-"))
                            pointOnCurvCurveDist += EndPointBufferDistance;
                        else
                            pointOnCurvCurveDist -= EndPointBufferDistance;


                        ActualEndingPoint = CurveEntity.GetPointAtDist(pointOnCurvCurveDist);
                    }
                   
                }

                trans.Commit();
                return true;
            }
        }
    }
}
