/*
 * Places center blocks, with optional upstream and downstream companion blocks, along a
 * user-selected curve in the active AutoCAD drawing. Callers fill the public curve, point,
 * offset-curve and spacing properties, then call DrawBlocks, which calls CopyBlockToLocal on each
 * enabled block, computes buffered start and end points, and runs the placement method chosen by
 * the spacing style. Most placement methods turn distances along CurveEntity or an offset curve
 * into points through DrawBlockByCurve and PlaceBlockRules. DrawUpstreamBlock, DrawCenterBlock or
 * DrawDownstreamBlock then computes a rotation, calls PlaceBlock and records the new ObjectId. The
 * Direction sign, taken from BeginPoint and EndPoint, flips spacing signs and adds half a turn to
 * rotations, and the recorded ids can finally be gathered into one named group.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Common;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using PlaceBlockGroup.Properties;

namespace PlaceBlockGroup.Drawing
{
  public class Draw
  {

    #region Block Collections
    /// <summary>
    /// Private collections filled by the constructor; the UpStreamBlock, CenterBlock and
    /// DownstreamBlock properties each pick one entry from them by name.
    /// </summary>
    private ObservableCollection<Block> UpStreamBlockCollection { get; set; }

    private ObservableCollection<Block> CenterBlockCollection { get; set; }

    private ObservableCollection<Block> DownStreamBlockCollection { get; set; }
    #endregion


    /// <summary>
    /// Buffered terminal points on CurveEntity, set by SetActualStartingAndEndingPoints; every
    /// placement method except the end-point and vertex styles keeps its blocks between them.
    /// </summary>
    private Point3d ActualStartingPoint { get; set; }

    private Point3d ActualEndingPoint { get; set; }

    /// <summary>
    /// The Actual offset points are the projections of ActualStartingPoint and ActualEndingPoint
    /// onto an offset curve, set by DefineActualTerminalPoints or GetOffsetsStartAndEndPoints; they
    /// keep their default value while that offset curve is null.
    /// </summary>
    private Point3d ActualUpstreamOffsetStartPoint { get; set; }

    private Point3d ActualUpstreamOffsetEndPoint { get; set; }

    /// <summary>
    /// Projections of the unbuffered SelectedCurveStartingPoint and SelectedCurveEndingPoint onto
    /// the upstream offset curve, set by DefineOffsetTerminalPoints; the center and downstream
    /// pairs below follow the same pattern.
    /// </summary>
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
    /// Receives the ObjectId of each block placed by the three Draw*Block callbacks; DrawBlocks
    /// replaces it at the start of every run and GraphicGroup puts its contents into one group.
    /// </summary>
    private ObjectIdCollection objIdCollection { get; set; }

    #region Upstream Block Properties
    public Block UpStreamBlock
    {
      get
      {
        // The userCustomCenterDraw setting chooses between custom and standard cell names for all
        // three blocks, not only the center one.
        string cellName = Settings.Default.userCustomCenterDraw ? Settings.Default.userCustomUpstreamCellName : Settings.Default.userUpstreamCell;
        // string.Equals here is ordinal and case-sensitive; with no match the result is null,
        // which DrawBlocks, DrawBlocksByIncrement and DrawBlocksOnce test before placing this
        // block.
        return UpStreamBlockCollection.FirstOrDefault(x => x.Name.Equals(cellName));
      }
    }

    public string UpstreamBlockPlacement
    {
      get
      {
        return Settings.Default.userUpstreamCellPlacement;
      }
    }

    /// <summary>
    /// Only the sign is read, by GetNormalAngle, to choose between two relative rotations that
    /// differ by half a turn.
    /// </summary>
    public double UpstreamOffset { get; set; }

    public double UpstreamSpacing
    {
      get
      {
        return Settings.Default.userUpstreamSpacing;
      }
    }

    /// <summary>
    /// When set, upstream blocks are placed on this curve instead of CurveEntity, using terminal
    /// points projected onto it.
    /// </summary>
    public Curve UpstreamBlockOffsetCurve { get; set; }

    #endregion

    #region Center Block Properties
    public Block CenterBlock
    {
      get
      {
        string cellName = Settings.Default.userCustomCenterDraw ? Settings.Default.userCustomCenterCellName : Settings.Default.userCenterCell;
        return CenterBlockCollection.FirstOrDefault(x => x.Name.Equals(cellName));
      }
    }

    public double CenterOffset { get; set; }

    /// <summary>
    /// When set, center blocks are placed on this curve and the center walk in each style uses its
    /// length and projected terminal points.
    /// </summary>
    public Curve CenterBlockOffsetCurve { get; set; }
    #endregion

    #region Downstream Block Properties
    public Block DownstreamBlock
    {
      get
      {
        string cellName = Settings.Default.userCustomCenterDraw ? Settings.Default.userCustomDownstreamCellName : Settings.Default.userDownstreamCell;
        return DownStreamBlockCollection.FirstOrDefault(x => x.Name.Equals(cellName));
      }
    }

    public string DownstreamBlockPlacement
    {
      get
      {
        return Settings.Default.userDownstreamCellPlacement;
      }
    }

    public double DownstreamOffset { get; set; }

    public double DownstreamSpacing
    {
      get
      {
        return Settings.Default.userDownstreamSpacing;
      }
    }

    public Curve DownstreamBlockOffsetCurve { get; set; }
    #endregion

    #region Linear Element endpoints
    /// <summary>
    /// User-picked limits on CurveEntity; SetActualStartingAndEndingPoints uses them when their
    /// curve distance is not negative, and Direction compares their distances to pick the sign.
    /// </summary>
    public Point3d BeginPoint { get; set; }

    public Point3d EndPoint { get; set; }

    /// <summary>
    /// Applied only by SetActualStartingAndEndingPoints and only for the Increment, Max Spacing and
    /// Once styles; EndPointBufferDistance is applied for Increment and Max Spacing only.
    /// </summary>
    public double BeginPointBufferDistance
    {
      get
      {
        return Settings.Default.userBeginBuffer;
      }
    }

    public double EndPointBufferDistance
    {
      get
      {
        return Settings.Default.userEndBuffer;
      }
    }
    #endregion

    #region Spacing Criteria
    public string SpacingType
    {
      get
      {
        return Settings.Default.userSpacingStyle;
      }
    }

    /// <summary>
    /// Distance between consecutive center blocks. DrawBlocksByIncrement negates the stored value
    /// in the "-" direction and DrawBlocksByMaxSpacing overwrites it with the evened spacing, so
    /// after DrawBlocks it may differ from what the caller set.
    /// </summary>
    public double SpacingAmount { get; set; }

    /// <summary>
    /// In degrees; the Draw*Block methods read the same setting directly and convert it to radians
    /// when the angle type is not relative or perpendicular.
    /// </summary>
    public double Angle
    {
      get
      {
        return Settings.Default.userAngle;
      }
    }

    public string JustificationBlock
    {
      get
      {
        return Settings.Default.userJustificationCell;
      }
    }

    public string JustificationPlacement
    {
      get
      {
        return "origin";

      }
    }
    #endregion

    #region User Selected Path
    public Curve CurveEntity { get; set; }

    public Point3d SelectedCurveStartingPoint { get; set; }

    public Point3d SelectedCurveEndingPoint { get; set; }

    public double UpstreamDistanceToPointOnCurve { get; set; }

    public double CenterDistanceToPointOnCurve { get; set; }

    public double DownstreamDistanceToPointOnCurve { get; set; }

    /// <summary>
    /// Anchor for the Once style: DrawBlocksOnce projects it onto each curve it draws on and
    /// measures block offsets from that projection.
    /// </summary>
    public Point3d PointOnUserSelectedCurve { get; set; }

    public bool GroupingEnabled
    {
      get
      {
        return false;
      }
    }
    #endregion

    /// <summary>
    /// Copies the entries into new collections, so adding or removing items in the caller's
    /// collections afterwards does not change what this instance sees.
    /// </summary>
    public Draw(ObservableCollection<Block> upstreamBlocks, ObservableCollection<Block> centerBlocks, ObservableCollection<Block> downstreamBlocks)
    {
      this.UpStreamBlockCollection = new ObservableCollection<Block>();
      this.CenterBlockCollection = new ObservableCollection<Block>();
      this.DownStreamBlockCollection = new ObservableCollection<Block>();
      foreach (Block block in upstreamBlocks)
      {
        this.UpStreamBlockCollection.Add(block);
      }
      foreach (Block block in centerBlocks)
      {
        this.CenterBlockCollection.Add(block);
      }
      foreach (Block block in downstreamBlocks)
      {
        this.DownStreamBlockCollection.Add(block);
      }
    }

    /// <summary>
    /// Per-block-type state for PlaceBlockRules: the curve walked, its unbuffered (sp, ep) and
    /// buffered (ActualSp, ActualEp) terminal points, the current distance along that curve, and
    /// the two outputs placeBlock and exit. As a struct it is passed by ref so the rules can write
    /// the outputs back.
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
    /// Recomputed on every read from CurveEntity; BeginPoint at distance 30 and EndPoint at 10 give
    /// "-", while equal distances give "+".
    /// </summary>
    private string Direction
    {
      get
      {
        var distanceBegin = CurveEntity.GetDistAtPoint(BeginPoint);
        var distanceEnd = CurveEntity.GetDistAtPoint(EndPoint);

        if (distanceBegin > distanceEnd)
        {
          return "-";
        }
        return "+";

      }
    }

    /// <summary>
    /// Entry point: prepares blocks and terminal points, runs the placement for the configured
    /// spacing style, and optionally groups the result.
    /// </summary>
    public void DrawBlocks()
    {

      // A fresh collection per run, so a group only contains blocks placed by this call.
      objIdCollection = new ObjectIdCollection();

      // This runs before any placement; GetBlockExtents, used for justification, finds a block
      // only by name in the active drawing's block table.
      if (UpStreamBlock != null && Settings.Default.userEnableUpstreamCell)
      {
        UpStreamBlock.CopyBlockToLocal();
      }

      if (CenterBlock != null)
      {
        CenterBlock.CopyBlockToLocal();
      }

      if (DownstreamBlock != null && Settings.Default.userEnableDownstreamCell)
      {
        DownstreamBlock.CopyBlockToLocal();
      }

      // Stops with nothing drawn when CurveEntity is null, the only case in which the method
      // returns false.
      if (!SetActualStartingAndEndingPoints())
      {
        return;
      }

      // Each style flag is tested on its own, so this order is the order the methods would run if
      // more than one flag were true.
      if (SpacingStyle.IsIncrement)
      {
        DrawBlocksByIncrement();
      }

      if (SpacingStyle.IsEven)
      {
        DrawBlocksEven();
      }

      if (SpacingStyle.IsMaxSpacing)
      {
        DrawBlocksByMaxSpacing();
      }

      if (SpacingStyle.IsOnce)
      {
        DrawBlocksOnce();
      }

      if (SpacingStyle.IsEndPoints)
      {
        DrawBlocksOnEndPoints();
      }

      if (SpacingStyle.IsVertex)
      {
        DrawBlocksOnEachVertex();
      }

      // Grouping runs last so objIdCollection already holds every block placed above.
      if (Settings.Default.userEnableGrouping)
      {
        GraphicGroup();
      }
    }

    /// <summary>
    /// Finds an unused group name, creates a selectable group under it in the drawing's group
    /// dictionary and fills it with the ids collected during placement, all inside a document lock.
    /// </summary>
    private void GraphicGroup()
    {
      string groupName = "UnnamedBlockGroup";
      using (DocumentLock docLock = Active.Document.LockDocument())
      {
        using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
        {
          DBDictionary group = (DBDictionary)trans.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
          // Names tried in order are UnnamedBlockGroup, then UnnamedBlockGroup1 up to
          // UnnamedBlockGroup99; after the 99th is found taken, rename reaches 100 and the search
          // stops.
          int rename = 0;
          bool groupNameExists = false;

          while (!groupNameExists)
          {
            try
            {
              if (group.Contains(groupName))
              {
                groupNameExists = false;
                Active.InfoMessage("Group name already exists, trying different name...");
                rename += 1;
                groupName = "UnnamedBlockGroup" + rename.ToString();
              }
              else
              {
                Active.InfoMessage("Found valid group name. Name: " + groupName);
                groupNameExists = true;
                break;
              }

              if (rename >= 100)
              {
                Active.InfoMessage("Could not find a suitable group name, you will have to manually create the group.");
                groupNameExists = false;
                break;
              }
            }
            catch (Exception e1)
            {
              groupNameExists = false;
              Active.InfoMessage("Invalid group name, trying different name...");
              LogUtility.LogEx(e1);
            }
          }

          // groupNameExists is true here only when an unused name was found; otherwise the placed
          // blocks stay in the drawing but are not grouped.
          if (groupNameExists)
          {
            //create a new group
            Group acGroup = new Group("Block group with no name.", true);

            // The dictionary is opened for read above and upgraded only once a name is known, so
            // it is written only when a group is actually added.
            group.UpgradeOpen();
            group.SetAt(groupName, acGroup);
            trans.AddNewlyCreatedDBObject(acGroup, true);

            // Get the block table for this drawing.

            BlockTable blockTable = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);

            // Open the Block table record Model space for write.

            BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

            // Inserts every collected ObjectId at the start of the group's entity list.
            acGroup.InsertAt(0, objIdCollection);

            trans.Commit();
          }
        }
      }
    }
    /// <summary>
    /// Walks the center curve from the justification distance in steps of SpacingAmount, placing
    /// downstream, center and upstream blocks at each step where PlaceBlockRules allows, until the
    /// walk leaves the curve or every block type has exited.
    /// </summary>
    private void DrawBlocksByIncrement()
    {
      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {

        // Both projections are needed because PlaceBlockRules compares buffered and unbuffered
        // terminal distances on whichever curve each block type uses.
        DefineActualTerminalPoints();
        DefineOffsetTerminalPoints();

        // sp_vars tracks the downstream block, curr_vars the center block and prev_vars the
        // upstream block; each switches to its offset curve and that curve's projected points when
        // one is set.
        PlaceemntVariables sp_vars;
        sp_vars.curve = CurveEntity;
        sp_vars.sp = SelectedCurveStartingPoint;
        sp_vars.ActualSp = ActualStartingPoint;
        sp_vars.ep = SelectedCurveEndingPoint;
        sp_vars.ActualEp = ActualEndingPoint;

        if (DownstreamBlockOffsetCurve != null)
        {
          sp_vars.curve = DownstreamBlockOffsetCurve;
          sp_vars.sp = DownstreamOffsetStartPoint;
          sp_vars.ActualSp = ActualDownstreamOffsetStartPoint;
          sp_vars.ep = DownstreamOffsetEndPoint;
          sp_vars.ActualEp = ActualDownstreamOffsetEndPoint;
        }

        PlaceemntVariables curr_vars;
        // The walk can start before the buffered start; PlaceBlockRules skips those positions
        // without ending the walk.
        curr_vars.distance = GetCenterBlockDistanceByBlockJustification();

        if (Direction.Equals("-"))
        {
          // Negates the stored property rather than a local copy, so the step below moves towards
          // smaller curve distances.
          SpacingAmount = -SpacingAmount;
        }

        curr_vars.curve = CurveEntity;
        curr_vars.sp = SelectedCurveStartingPoint;
        curr_vars.ActualSp = ActualStartingPoint;
        curr_vars.ep = SelectedCurveEndingPoint;
        curr_vars.ActualEp = ActualEndingPoint;

        if (CenterBlockOffsetCurve != null)
        {
          curr_vars.curve = CenterBlockOffsetCurve;
          curr_vars.sp = CenterOffsetStartPoint;
          curr_vars.ActualSp = ActualCenterOffsetStartPoint;
          curr_vars.ep = CenterOffsetEndPoint;
          curr_vars.ActualEp = ActualCenterOffsetEndPoint;
        }

        // point is always taken on the center curve; the other block types project it onto their
        // own curve inside DrawBlockByCurve.
        Point3d point = curr_vars.curve.GetPointAtDist(curr_vars.distance);

        PlaceemntVariables prev_vars;
        prev_vars.curve = CurveEntity;
        prev_vars.sp = SelectedCurveStartingPoint;
        prev_vars.ActualSp = ActualStartingPoint;
        prev_vars.ep = SelectedCurveEndingPoint;
        prev_vars.ActualEp = ActualEndingPoint;

        if (UpstreamBlockOffsetCurve != null)
        {
          prev_vars.curve = UpstreamBlockOffsetCurve;
          prev_vars.sp = UpstreamOffsetStartPoint;
          prev_vars.ActualSp = ActualUpstreamOffsetStartPoint;
          prev_vars.ep = UpstreamOffsetEndPoint;
          prev_vars.ActualEp = ActualUpstreamOffsetEndPoint;
        }

        bool loop_frag = true;

        curr_vars.exit = false;
        prev_vars.exit = false;
        sp_vars.exit = false;

        curr_vars.placeBlock = false;
        prev_vars.placeBlock = false;
        sp_vars.placeBlock = false;



        // Each pass handles one center position, in the order downstream, center, upstream. A
        // block type is no longer tried once its exit flag is set.
        while (loop_frag)
        {

          // DOWNSTREAM BLOCK CONSTRUCTION
          if (DownstreamBlock != null && Settings.Default.userEnableDownstreamCell)
          {
            if (!sp_vars.exit)
            {
              // In the "+" direction the downstream block sits DownstreamSpacing before the
              // center: center at 20 with spacing 3 gives 17, while in "-" it gives 23.
              sp_vars.distance = curr_vars.distance;
              if (Direction.Equals("-"))
              {
                sp_vars.distance += DownstreamSpacing;
              }
              else
              {
                sp_vars.distance -= DownstreamSpacing;
              }

              PlaceBlockRules(ref sp_vars);
              if (sp_vars.placeBlock)
              {
                // The distance passed here is added to the projection of point, so only the
                // offset from the center distance is passed.
                DrawBlockByCurve(sp_vars.curve, sp_vars.distance - curr_vars.distance, point, DrawDownstreamBlock);
              }
            }
            else
            {
              sp_vars.exit = true;
            }
          }
          else
          {
            // A disabled or missing downstream block counts as exited, so it never keeps the loop
            // running.
            sp_vars.exit = true;
          }

          // CENTER BLOCK CONSTRUCTION
          if (!curr_vars.exit)
          {
            PlaceBlockRules(ref curr_vars);
            // The center block is drawn only when PlaceBlockRules allows it. Its exit flag
            // still drives loop termination.
            if (curr_vars.placeBlock)
            {
              DrawBlockByCurve(curr_vars.curve, 0.0, point, DrawCenterBlock);
            }
          }
          else
          {
            curr_vars.exit = true;
          }

          // UPSTREAM BLOCK CONSTRUCTION
          if (UpStreamBlock != null && Settings.Default.userEnableUpstreamCell)
          {
            if (!prev_vars.exit)
            {
              // Upstream uses the opposite sign: center at 20 with spacing 3 gives 23 in the "+"
              // direction and 17 in "-".
              prev_vars.distance = curr_vars.distance;
              if (Direction.Equals("-"))
              {
                prev_vars.distance -= UpstreamSpacing;
              }
              else
              {
                prev_vars.distance += UpstreamSpacing;
              }

              PlaceBlockRules(ref prev_vars);
              if (prev_vars.placeBlock)
              {
                // As for the downstream block, only the offset from the center distance is passed,
                // since DrawBlockByCurve adds it to the projection of point.
                DrawBlockByCurve(prev_vars.curve, prev_vars.distance - curr_vars.distance, point, DrawUpstreamBlock);
              }


            }
            else
            {
              prev_vars.exit = true;
            }
          }
          else
          {
            // A disabled or missing upstream block counts as exited, like the downstream case.
            prev_vars.exit = true;
          }

          // The walk stops at distance 0 or the full curve length regardless of the exit flags, so
          // no point is requested off the center curve.
          curr_vars.distance += SpacingAmount;
          if (curr_vars.distance >= 0.0 && curr_vars.distance < curr_vars.curve.GetDistAtPoint(curr_vars.curve.EndPoint))
          {
            point = curr_vars.curve.GetPointAtDist(curr_vars.distance);
          }
          else
          {
            loop_frag = false;
          }

          //if both sides have exited, then set loop fragment to false
          if (sp_vars.exit && curr_vars.exit && prev_vars.exit)
          {
            loop_frag = false;
          }
        }

        trans.Commit();
      }
    }
    /// <summary>
    /// Spreads as many center blocks as fit at SpacingAmount between the actual start and end,
    /// centering the run so the leftover length is split equally between both ends; no upstream or
    /// downstream blocks are drawn.
    /// </summary>
    private void DrawBlocksEven()
    {

      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {
        Curve curve = CurveEntity;
        Point3d sp = ActualStartingPoint;
        Point3d ep = ActualEndingPoint;
        double spacing = SpacingAmount;

        // Only the Actual offset points are filled here; they are used when a center offset curve
        // is set.
        GetOffsetsStartAndEndPoints();
        if (CenterBlockOffsetCurve != null)
        {
          curve = CenterBlockOffsetCurve;
          sp = ActualCenterOffsetStartPoint;
          ep = ActualCenterOffsetEndPoint;
        }

        // The total is the curve length between sp and ep. The
        // begin buffer does not shorten this length.
        double totalDistance = Math.Abs(curve.GetDistAtPoint(ep) - curve.GetDistAtPoint(sp));
        // With totalDistance 10 and spacing 3: spacingCount 3, blockCount 4 and extraSpacing (10 -
        // 9) / 2 = 0.5, so blocks land 0.5, 3.5, 6.5 and 9.5 from sp.
        int spacingCount = (int)(totalDistance / spacing);
        int blockCount = spacingCount + 1;
        double extraSpacing = (totalDistance - spacingCount * spacing) / 2;

        // Negating both steps makes the run go from sp towards smaller curve distances, and only
        // the local copy of the spacing changes.
        if (Direction.Equals("-"))
        {
          spacing = -spacing;
          extraSpacing = -extraSpacing;
        }

        double distance = curve.GetDistAtPoint(sp);
        distance += extraSpacing;

        for (int i = 0; i < blockCount; i++)
        {
          Point3d point = curve.GetPointAtDist(distance);
          Vector3d firstDerivative = curve.GetFirstDerivative(point);
          DrawCenterBlock(point, firstDerivative);
          distance += spacing;
        }

        trans.Commit();
      }
    }

    /// <summary>
    /// Places center blocks from the actual start to the actual end at an evened spacing no larger
    /// than SpacingAmount, so the first and last block sit on the terminal points.
    /// </summary>
    private void DrawBlocksByMaxSpacing()
    {
      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {
        GetOffsetsStartAndEndPoints();

        PlaceemntVariables placeVars;

        placeVars.curve = CurveEntity;
        placeVars.sp = ActualStartingPoint;
        placeVars.ep = ActualEndingPoint;

        if (CenterBlockOffsetCurve != null)
        {
          placeVars.curve = CenterBlockOffsetCurve;
          placeVars.sp = ActualCenterOffsetStartPoint;
          placeVars.ep = ActualCenterOffsetEndPoint;
        }

        // The walk starts exactly at sp's distance, and the first pass places a block there.
        placeVars.distance = placeVars.curve.GetDistAtPoint(placeVars.sp);


        Point3d point = placeVars.curve.GetPointAtDist(placeVars.distance);

        // In the "-" direction placement runs from sp back to ep, so the same length is used and
        // the spacing is negated.
        if (Direction.Equals("-"))
        {
          // Replaces SpacingAmount with the evened spacing for the span between sp and ep; see
          // GetEvenSpaceBetweenBlocks.
          SpacingAmount = -1.0 * GetEvenSpaceBetweenBlocks(placeVars.curve.GetDistAtPoint(placeVars.sp) - placeVars.curve.GetDistAtPoint(placeVars.ep));
        }
        else
        {
          SpacingAmount = GetEvenSpaceBetweenBlocks(placeVars.curve.GetDistAtPoint(placeVars.ep) - placeVars.curve.GetDistAtPoint(placeVars.sp));
        }

        // Distance of the previous step, used to recognise the step that first passes ep.
        double PrevDistance = 0.0;

        bool loop_frag = true;
        while (loop_frag)
        {

          if (Direction.Equals("-"))
          {
            // Once the distance drops below ep's, a last block is drawn only if ep lies between
            // the previous and current distances, and the walk ends.
            if (placeVars.distance < placeVars.curve.GetDistAtPoint(placeVars.ep))
            {
              if (placeVars.curve.GetDistAtPoint(placeVars.ep) < PrevDistance &&
                placeVars.curve.GetDistAtPoint(placeVars.ep) > placeVars.distance &&
                placeVars.curve.GetDistAtPoint(placeVars.ep) - PrevDistance >= SpacingAmount)
              {
                DrawBlockByCurve(placeVars.curve, 0.0, point, DrawCenterBlock);
              }
              loop_frag = false;
            }
            else
            {
              point = placeVars.curve.GetPointAtDist(placeVars.distance);
              DrawBlockByCurve(placeVars.curve, 0.0, point, DrawCenterBlock);
            }
          }
          else
          {
            if (placeVars.distance > placeVars.curve.GetDistAtPoint(placeVars.ep))
            {
              // Past ep a block is drawn only on the first overshooting step; later steps fail
              // this test because PrevDistance is then beyond ep, and the walk runs on until the
              // distance leaves the curve.
              if (placeVars.curve.GetDistAtPoint(placeVars.ep) > PrevDistance &&
                placeVars.curve.GetDistAtPoint(placeVars.ep) < placeVars.distance &&
                placeVars.curve.GetDistAtPoint(placeVars.ep) - PrevDistance <= SpacingAmount)
              {
                DrawBlockByCurve(placeVars.curve, 0.0, point, DrawCenterBlock);
              }
            }
            else
            {
              // Within ep, point was already computed at the end of the previous pass, or before
              // the loop for the first block.
              DrawBlockByCurve(placeVars.curve, 0.0, point, DrawCenterBlock);
            }
          }
          PrevDistance = placeVars.distance;
          placeVars.distance += SpacingAmount;
          // Leaving the range from 0 to the curve length ends the walk in both directions.
          if (placeVars.distance >= 0.0 && placeVars.distance < placeVars.curve.GetDistAtPoint(placeVars.curve.EndPoint))
          {
            point = placeVars.curve.GetPointAtDist(placeVars.distance);
          }
          else
          {
            loop_frag = false;
          }
        }
        trans.Commit();
      }
    }

    /// <summary>
    /// Returns the spacing that splits totalDistance into equal intervals none longer than
    /// SpacingAmount. With 9 and SpacingAmount 3 the remainder is 0, giving 9 / 3 = 3; with 10 it
    /// is 10 / (3 + 1) = 2.5.
    /// </summary>
    private double GetEvenSpaceBetweenBlocks(double totalDistance)
    {
      double newSpacing;
      if ((totalDistance % SpacingAmount) == 0.0)
      {
        newSpacing = (totalDistance / Math.Truncate(totalDistance / SpacingAmount));
      }
      else
      {
        newSpacing = (totalDistance / (Math.Truncate(totalDistance / SpacingAmount) + 1.0));
      }
      return newSpacing;
    }

    /// <summary>
    /// Places one center block near PointOnUserSelectedCurve, shifted by the justification, plus
    /// the enabled downstream and upstream blocks at their spacings from that point.
    /// </summary>
    private void DrawBlocksOnce()
    {
      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {
        DefineActualTerminalPoints();

        double distance = GetCenterBlockDistanceByBlockJustification();

        if (CenterBlockOffsetCurve != null)
        {
          // The justification distance minus the buffered start distance is the shift from the
          // projected user point; with center justification and no edge type the shift is 0.
          DrawBlockByCurve(CenterBlockOffsetCurve, distance - CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint), PointOnUserSelectedCurve, DrawCenterBlock);
        }
        else
        {
          DrawBlockByCurve(CurveEntity, distance - CurveEntity.GetDistAtPoint(ActualStartingPoint), PointOnUserSelectedCurve, DrawCenterBlock);
        }

        if (DownstreamBlock != null && Settings.Default.userEnableDownstreamCell)
        {
          // Downstream and upstream offsets are measured from the projected user point, not from
          // the shifted center, with the same signs as in the Increment style.
          double DownstreamBlockdistance = -DownstreamSpacing;

          if (Direction.Equals("-"))
          {
            DownstreamBlockdistance = DownstreamSpacing;
          }

          if (DownstreamBlockOffsetCurve != null)
          {
            DrawBlockByCurve(DownstreamBlockOffsetCurve, DownstreamBlockdistance, PointOnUserSelectedCurve, DrawDownstreamBlock);
          }
          else
          {
            DrawBlockByCurve(CurveEntity, DownstreamBlockdistance, PointOnUserSelectedCurve, DrawDownstreamBlock);
          }
        }

        if (UpStreamBlock != null && Settings.Default.userEnableUpstreamCell)
        {
          double UpstreamBlockdistance = UpstreamSpacing;

          if (Direction.Equals("-"))
          {
            UpstreamBlockdistance = -UpstreamSpacing;
          }

          if (UpstreamBlockOffsetCurve != null)
          {
            DrawBlockByCurve(UpstreamBlockOffsetCurve, UpstreamBlockdistance, PointOnUserSelectedCurve, DrawUpstreamBlock);
          }
          else
          {
            DrawBlockByCurve(CurveEntity, UpstreamBlockdistance, PointOnUserSelectedCurve, DrawUpstreamBlock);
          }
        }

        trans.Commit();
      }
    }

    /// <summary>
    /// Places one center block at each end of the curve in use, ignoring BeginPoint, EndPoint and
    /// the buffers.
    /// </summary>
    private void DrawBlocksOnEndPoints()
    {
      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {

        if (CenterBlockOffsetCurve != null)
        {
          DrawBlockByCurve(CenterBlockOffsetCurve, 0.0, CenterBlockOffsetCurve.StartPoint, DrawCenterBlock);
          DrawBlockByCurve(CenterBlockOffsetCurve, 0.0, CenterBlockOffsetCurve.EndPoint, DrawCenterBlock);
        }
        else
        {
          DrawBlockByCurve(CurveEntity, 0.0, CurveEntity.StartPoint, DrawCenterBlock);
          DrawBlockByCurve(CurveEntity, 0.0, CurveEntity.EndPoint, DrawCenterBlock);
        }

        trans.Commit();
      }
    }

    /// <summary>
    /// Places a center block at every vertex when the curve in use, the center offset curve if set,
    /// is a Polyline; any other curve type returns without drawing.
    /// </summary>
    private void DrawBlocksOnEachVertex()
    {

      if (CurveEntity == null)
      {
        return;
      }

      Curve curve = CurveEntity;

      if (CenterBlockOffsetCurve != null)
      {
        curve = CenterBlockOffsetCurve;
      }

      Polyline pl = curve as Polyline;

      if (pl == null)
      {
        return;
      }

      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {
        for (int i = 0; i < pl.NumberOfVertices; i++)
        {
          DrawBlockByCurve(curve, 0.0, pl.GetPoint3dAt(i), DrawCenterBlock);
        }

        trans.Commit();
      }
    }

    /// <summary>
    /// Gives the center distance that puts a justification block's edge on actPoint. With actPoint
    /// at 10, min extent X -2, factor 1 and spacing 5 the result is 10 + 2 - 5 = 7; with max extent
    /// X 3 and factor -1 it is 10 - 3 + 5 = 12.
    /// </summary>
    private double GetDistToCenterPoint(Curve curve, Block block, Point3d actPoint, double spacing, double factor)
    {
      double distAtCurve = 0;
      Point3d point = new Point3d(0.0, 0.0, 0.0);

      // For a positive factor the shift is the block's min-extent width; for a negative one it is
      // minus its max-extent width.
      double distToMaxPoint = BlockExtentsDistanceToMinPointFromOrigin(block);

      if (factor < 0)
      {
        distToMaxPoint = -BlockExtentsDistanceToMaxPointFromOrigin(block);
      }

      // If the shifted distance falls off the curve, the unclamped distance is used.
      try
      {
        distAtCurve = curve.GetDistAtPoint(actPoint) + distToMaxPoint;
        point = curve.GetPointAtDist(distAtCurve);
      }
      catch
      {
      }
      // If GetDistAtPoint throws, distAtCurve stays 0 and the result is just minus factor times
      // spacing.
      return distAtCurve - (factor * spacing);
    }
    /// <summary>
    /// Returns the curve distance for the first center block from the justification block type
    /// (downstream, upstream or center) and edge type, measured from the buffered start on the
    /// curve that block type uses; Increment and Once start from it.
    /// </summary>
    private double GetCenterBlockDistanceByBlockJustification()
    {
      double distance = 0.0;

      if (JustificationBlockType.IsDownstreamBlock)
      {
        if (JustificationEdgeType.IsUpstreamEdge)
        {
          if (DownstreamBlockOffsetCurve != null)
          {
            distance = GetDistToCenterPoint(DownstreamBlockOffsetCurve, DownstreamBlock, ActualDownstreamOffsetStartPoint, DownstreamSpacing, -1f);
          }
          else
          {
            distance = GetDistToCenterPoint(CurveEntity, DownstreamBlock, ActualStartingPoint, DownstreamSpacing, -1f);
          }
        }
        else if (JustificationEdgeType.IsDownstreamEdge)
        {
          if (DownstreamBlockOffsetCurve != null)
          {
            distance = GetDistToCenterPoint(DownstreamBlockOffsetCurve, DownstreamBlock, ActualDownstreamOffsetStartPoint, DownstreamSpacing, 1.0f);
          }
          else
          {
            distance = GetDistToCenterPoint(CurveEntity, DownstreamBlock, ActualStartingPoint, DownstreamSpacing, 1.0f);
          }
        }
        else if (DownstreamBlockOffsetCurve != null)
        {
          // With no edge type the downstream block's origin lands on the start in the "+"
          // direction: the center goes DownstreamSpacing further on, and DrawBlocksByIncrement
          // puts the downstream block DownstreamSpacing back.
          distance = DownstreamBlockOffsetCurve.GetDistAtPoint(ActualDownstreamOffsetStartPoint) + DownstreamSpacing;
        }
        else
        {
          distance = CurveEntity.GetDistAtPoint(ActualStartingPoint) + DownstreamSpacing;
        }
      }
      else if (JustificationBlockType.IsUpstreamBlock)
      {
        if (JustificationEdgeType.IsUpstreamEdge)
        {
          if (UpstreamBlockOffsetCurve != null)
          {
            distance = GetDistToCenterPoint(UpstreamBlockOffsetCurve, UpStreamBlock, ActualUpstreamOffsetStartPoint, UpstreamSpacing, -1f);
          }
          else
          {
            distance = GetDistToCenterPoint(CurveEntity, UpStreamBlock, ActualStartingPoint, UpstreamSpacing, -1f);
          }
        }
        else if (JustificationEdgeType.IsDownstreamEdge)
        {
          if (UpstreamBlockOffsetCurve != null)
          {
            distance = GetDistToCenterPoint(UpstreamBlockOffsetCurve, UpStreamBlock, ActualUpstreamOffsetStartPoint, UpstreamSpacing, 1.0f);
          }
          else
          {
            distance = GetDistToCenterPoint(CurveEntity, UpStreamBlock, ActualStartingPoint, UpstreamSpacing, 1.0f);
          }
        }
        else if (UpstreamBlockOffsetCurve != null)
        {
          // The center starts UpstreamSpacing before the start, so the upstream block, placed
          // UpstreamSpacing after the center in the "+" direction, lands on it.
          distance = UpstreamBlockOffsetCurve.GetDistAtPoint(ActualUpstreamOffsetStartPoint) - UpstreamSpacing;
        }
        else
        {
          distance = CurveEntity.GetDistAtPoint(ActualStartingPoint) - UpstreamSpacing;
        }
      }
      else if (JustificationEdgeType.IsUpstreamEdge)
      {
        if (CenterBlockOffsetCurve != null)
        {
          // Upstream edge of the center block: its origin moves back by the max-extent width, so
          // start 10 with max X 3 gives 7.
          distance = CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint) - BlockExtentsDistanceToMaxPointFromOrigin(CenterBlock);
        }
        else
        {
          distance = CurveEntity.GetDistAtPoint(ActualStartingPoint) - BlockExtentsDistanceToMaxPointFromOrigin(CenterBlock);
        }
      }
      else if (JustificationEdgeType.IsDownstreamEdge)
      {
        if (CenterBlockOffsetCurve != null)
        {
          // Downstream edge of the center block: its origin moves on by the min-extent width, so
          // start 10 with min X -2 gives 12.
          distance = CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint) + BlockExtentsDistanceToMinPointFromOrigin(CenterBlock);
        }
        else
        {
          distance = CurveEntity.GetDistAtPoint(ActualStartingPoint) + BlockExtentsDistanceToMinPointFromOrigin(CenterBlock);
        }
      }
      else if (CenterBlockOffsetCurve != null)
      {
        distance = CenterBlockOffsetCurve.GetDistAtPoint(ActualCenterOffsetStartPoint);
      }
      else
      {
        // No justification block and no edge: the center origin sits on the buffered start.
        distance = CurveEntity.GetDistAtPoint(ActualStartingPoint);
      }
      return distance;
    }

    /// <summary>
    /// Returns the absolute X distance from the block origin to the max extents X. The Min variant
    /// reads MinPoint.X instead. Any extents failure
    /// gives 0.
    /// </summary>
    private double BlockExtentsDistanceToMaxPointFromOrigin(Block block)
    {
      Extents3d obj_extents = new Extents3d();
      if (GetBlockExtents(block, ref obj_extents) == false)
      {
        return 0.0;
      }

      Point3d block_orgin = new Point3d(0.0, 0.0, 0.0);

      double result = block_orgin.X - obj_extents.MaxPoint.X;
      if (result < 0.0)
      {
        result = -1.0 * result;
      }

      return result;

    }
    /// <summary>
    /// This function measures the distance from block orgin to min point of block
    /// extents. The block orgin is taken as 0.0.
    /// </summary>
    /// <param name="block"></param>
    private double BlockExtentsDistanceToMinPointFromOrigin(Block block)
    {
      Extents3d obj_extents = new Extents3d();
      if (GetBlockExtents(block, ref obj_extents) == false)
      {
        return 0.0;
      }

      Point3d block_orgin = new Point3d(0.0, 0.0, 0.0);

      // Extents spanning X from -2 to 3 give 2 here and 3 from the Max variant.
      double result = obj_extents.MinPoint.X - block_orgin.X;
      if (result < 0.0)
      {
        result = -1.0 * result;
      }

      return result;

    }

    /// <summary>
    /// Reads extents from a temporary, unrotated and unscaled BlockReference at the origin on the
    /// definition found by block.Name; the reference is not added to the database. Returns false,
    /// leaving extents unchanged, when the name is not in the block table.
    /// </summary>
    private bool GetBlockExtents(Block block, ref Extents3d extents)
    {
      using (DocumentLock docLock = Active.Document.LockDocument())
      {
        using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
        {

          BlockTable blockTable;
          blockTable = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);

          if (blockTable.Has(block.Name))
          {
            using (BlockTableRecord blockTableRecord = (BlockTableRecord)trans.GetObject(blockTable[block.Name], OpenMode.ForRead))
            {
              BlockReference blkRef = new BlockReference(new Point3d(0.0, 0.0, 0.0), blockTableRecord.ObjectId);

              extents = blkRef.GeometricExtents;
              return true;
            }
          }
          trans.Commit();
        }
      }
      return false;
    }

    /// <summary>
    /// Projects point onto curve, moves distance further along it (a negative distance moves back)
    /// and calls func with that point and the tangent there. Nothing is drawn past the end: with
    /// length 50, projection at 48 and distance 3 the target is 51, so no block.
    /// </summary>
    private void DrawBlockByCurve(Curve curve, double distance, Point3d point, PositionFunc func)
    {
      Point3d closestPt = curve.GetClosestPointTo(point, false);
      if (curve.GetDistAtPoint(curve.EndPoint) >= distance + curve.GetDistAtPoint(closestPt))
      {
        Point3d placeBlockPoint = curve.GetPointAtDist(distance + curve.GetDistAtPoint(closestPt));
        Vector3d firstDerivative = curve.GetFirstDerivative(placeBlockPoint);
        func(placeBlockPoint, firstDerivative);
      }
    }

    /// <summary>
    /// polyAngle is the negated tangent angle; relative mode turns it into a normal through
    /// GetNormalAngle, otherwise the fixed userAngle is converted from degrees (90 gives π/2). The
    /// "-" direction adds half a turn, and the new ObjectId is kept for grouping. The perpendicular
    /// angle type falls through to the fixed angle here.
    /// </summary>
    private void DrawUpstreamBlock(Point3d point, Vector3d firstDerivative)
    {
      double angle = 0.0;
      double polyAngle = -Math.Atan2(firstDerivative.Y, firstDerivative.X);

      if (AngleType.IsRelative)
      {
        angle = GetNormalAngle(UpstreamOffset, polyAngle);
      }
      else
      {
        angle = Settings.Default.userAngle * (Math.PI / 180.0);
      }


      if (Direction.Equals("-"))
      {
        angle += Math.PI;
      }
      ObjectId objId = new ObjectId();

      UpStreamBlock.PlaceBlock(point, angle, ref objId);

      objIdCollection.Add(objId);
    }
    /// <summary>
    /// Same rotation rules as DrawUpstreamBlock plus a perpendicular mode that turns the normal
    /// angle a further quarter turn; returns without drawing when no center block matched.
    /// </summary>
    private void DrawCenterBlock(Point3d point, Vector3d firstDerivative)
    {
      if (CenterBlock == null)
      {
        return;
      }
      double angle = 0.0;
      double polyAngle = -Math.Atan2(firstDerivative.Y, firstDerivative.X);
      if (AngleType.IsRelative)
      {
        angle = GetNormalAngle(CenterOffset, polyAngle);
      }
      else if (AngleType.IsPerpendicular)
      {
        angle = GetNormalAngle(CenterOffset, polyAngle);
        angle = MakePerpendicular(CenterOffset, angle);
      }
      else
      {
        angle = Settings.Default.userAngle * (Math.PI / 180.0);
      }

      if (Direction.Equals("-"))
      {
        angle += Math.PI;
      }

      ObjectId objId = new ObjectId();

      CenterBlock.PlaceBlock(point, angle, ref objId);

      objIdCollection.Add(objId);
    }

    /// <summary>
    /// Downstream counterpart of DrawUpstreamBlock, using the sign of DownstreamOffset.
    /// </summary>
    private void DrawDownstreamBlock(Point3d point, Vector3d firstDerivative)
    {
      double angle = 0.0;
      double polyAngle = -Math.Atan2(firstDerivative.Y, firstDerivative.X);

      if (AngleType.IsRelative)
      {
        angle = GetNormalAngle(DownstreamOffset, polyAngle);
      }
      else
      {
        angle = Settings.Default.userAngle * (Math.PI / 180.0);
      }

      if (Direction.Equals("-"))
      {
        angle += Math.PI;
      }

      ObjectId objId = new ObjectId();

      DownstreamBlock.PlaceBlock(point, angle, ref objId);

      objIdCollection.Add(objId);
    }

    /// <summary>
    /// A tangent along +X gives angle 0, so offset 0 or more yields -π/2 and a negative offset
    /// yields π/2; a tangent along +Y gives -π/2, so offset 0 or more yields 0.
    /// </summary>
    private double GetNormalAngle(double offset, double angle)
    {
      if (offset >= 0.0)
      {
        return (Math.PI / 2.0 - angle - Math.PI);
      }

      return Math.PI / 2.0 - angle;
    }
    /// <summary>
    /// Offset 0 or more subtracts a quarter turn, so -π/2 becomes -π; a negative offset adds a
    /// quarter turn instead.
    /// </summary>
    private double MakePerpendicular(double offset, double angle)
    {
      if (offset >= 0.0)
      {
        return (angle - (Math.PI / 2.0));
      }

      return (angle + (Math.PI / 2.0));
    }

    /// <summary>
    /// Sets placeBlock and exit for one candidate distance; the tests run in order and the first
    /// match wins. exit is set for distances past the buffered end, which ends that block type's
    /// part of the walk.
    /// </summary>
    private void PlaceBlockRules(ref PlaceemntVariables placevars)
    {
      // Rounding all five values to 4 decimals keeps tiny floating-point drift, such as 47.99999
      // against 48, from moving a candidate across a boundary.
      double distance = Math.Round(placevars.distance, 4, MidpointRounding.AwayFromZero);
      double actualStart = Math.Round(placevars.curve.GetDistAtPoint(placevars.ActualSp), 4, MidpointRounding.AwayFromZero);
      double actualEnd = Math.Round(placevars.curve.GetDistAtPoint(placevars.ActualEp), 4, MidpointRounding.AwayFromZero);
      double start = Math.Round(placevars.curve.GetDistAtPoint(placevars.sp), 4, MidpointRounding.AwayFromZero);
      double end = Math.Round(placevars.curve.GetDistAtPoint(placevars.ep), 4, MidpointRounding.AwayFromZero);

      // In the "-" direction the tests are: above actualStart up to end, skip and continue; from
      // start to below actualEnd, skip and exit; from actualEnd to actualStart inclusive, place;
      // above end, skip and continue; anything else, skip and exit.
      if (Direction.Equals("-"))
      {
        if (distance > actualStart && distance <= end)
        {
          placevars.placeBlock = false;
          placevars.exit = false;
          return;
        }
        else if (distance < actualEnd && distance >= start)
        {
          placevars.placeBlock = false;
          placevars.exit = true;
          return;
        }
        else if (distance <= actualStart && distance >= actualEnd)
        {
          placevars.placeBlock = true;
          placevars.exit = false;
          return;
        }
        else if (distance > end)
        {
          placevars.placeBlock = false;
          placevars.exit = false;
          return;
        }
        else
        {
          placevars.placeBlock = false;
          placevars.exit = true;
          return;
        }

      }
      else
      {
        // With start 0, actualStart 2, actualEnd 48 and end 50: distance 1 skips and continues, 10
        // places, 49 skips and exits, -1 skips and continues, and 51 skips and exits.
        if (distance < actualStart && distance >= start)
        {
          placevars.placeBlock = false;
          placevars.exit = false;
          return;
        }
        else if (distance > actualEnd && distance <= end)
        {
          placevars.placeBlock = false;
          placevars.exit = true;
          return;
        }
        else if (distance >= actualStart && distance <= actualEnd)
        {
          placevars.placeBlock = true;
          placevars.exit = false;
          return;
        }
        else if (distance < start)
        {
          placevars.placeBlock = false;
          placevars.exit = false;
          return;
        }
        else
        {
          placevars.placeBlock = false;
          placevars.exit = true;
          return;
        }

      }
    }

    /// <summary>
    /// Signature of DrawUpstreamBlock, DrawCenterBlock and DrawDownstreamBlock, which
    /// DrawBlockByCurve and DrawBlocksEven call with a point and the curve's first derivative
    /// there.
    /// </summary>
    public delegate void PositionFunc(Point3d point, Vector3d firstDerivative);

    /// <summary>
    /// Projects the buffered start and end onto each offset curve that is set; Even and Max Spacing
    /// call this, while Increment and Once call DefineActualTerminalPoints, which sets the same
    /// properties the same way.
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
    /// Projects the unbuffered selected-curve ends onto each offset curve that is set; only
    /// DrawBlocksByIncrement uses them, as the sp and ep bounds for PlaceBlockRules.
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
    /// Sets ActualStartingPoint and ActualEndingPoint from BeginPoint and EndPoint, or the selected
    /// curve ends, and moves them inward by the buffers; must run before any placement method.
    /// </summary>
    private bool SetActualStartingAndEndingPoints()
    {

      using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
      {
        if (CurveEntity == null)
        {
          return false;
        }

        if (CurveEntity.GetDistAtPoint(BeginPoint) >= 0.0)
        {
          // This checks Begin Point, this allows the user to change the starting pt.
          ActualStartingPoint = BeginPoint;
        }
        else
        {
          ActualStartingPoint = SelectedCurveStartingPoint;
        }

        if (BeginPointBufferDistance > 0.0)
        {
          if (SpacingType.Equals("Increment") || SpacingType.Equals("Max Spacing") || SpacingType.Equals("Once"))
          {
            double distance = CurveEntity.GetDistAtPoint(ActualStartingPoint);

            // Direction compares BeginPoint and EndPoint, not the points set here, so buffering
            // never changes it.
            if (Direction.Equals("-"))
            {
              // The buffer moves the start inward: BeginPoint at 0 with buffer 2 becomes 2 in the
              // "+" direction, and at 40 in "-" it becomes 38.
              distance -= BeginPointBufferDistance;
            }
            else
            {
              distance += BeginPointBufferDistance;
            }

            ActualStartingPoint = CurveEntity.GetPointAtDist(distance);
          }
        }

        if (CurveEntity.GetDistAtPoint(EndPoint) >= 0.0)
        {
          ActualEndingPoint = EndPoint;
        }
        else
        {
          ActualEndingPoint = SelectedCurveEndingPoint;
        }

        if (EndPointBufferDistance > 0.0)
        {
          // The end buffer moves the end inward for Increment and Max Spacing only: EndPoint at 50
          // with buffer 2 becomes 48 in the "+" direction.
          if (SpacingType.Equals("Increment") || SpacingType.Equals("Max Spacing"))
          {
            double distance = CurveEntity.GetDistAtPoint(ActualEndingPoint);

            if (Direction.Equals("-"))
            {
              distance += EndPointBufferDistance;
            }
            else
            {
              distance -= EndPointBufferDistance;
            }

            ActualEndingPoint = CurveEntity.GetPointAtDist(distance);
          }
        }
        trans.Commit();
      }

      return true;
    }
  }
}
