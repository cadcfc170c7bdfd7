/*
 * Computes a 3D line from side slopes projected off a reference linear entity, either toward a
 * terrain model or to a set elevation or distance, and returns the slope-limit lines as the rule's
 * target. The constructors store the reference entity, an optional terrain reference, the distance
 * entries and the slope definition's option and value entries on the rule. ConstructTarget later
 * rebuilds a SideSlopeDefinition from that stored state through GetSlopeDefinition. It then
 * truncates and strokes the reference, computes a cut and fill slope per point, loads one
 * DTMSideSlopeInput per stroked piece and collects the SideslopeLimit features of the resulting
 * DTMs. Radial-to-surface options need a terrain; without one, the rule records a MissingTerrain
 * error status and yields no target.
 */
namespace Bentley.RalmeNo.GeometryModel
{
   /// <summary>
   /// Rule whose target is built from side-slope calculations on the terrain library; all
   /// configuration lives in option-entry fields and integer-keyed entries on the rule, so
   /// construction always reads the current state.
   /// </summary>
   public class RuledSurfaceBySlopeDTMRule : BaseLinEnt3dRule
   {
      /// <summary>
      /// Integer keys for the value entries stored with AddEntry and read with GetEntry.
      /// SetSlopeDefinition, GetSlopeDefinition and the StartDistance/EndDistance properties must
      /// use the same keys to reach the same entries.
      /// </summary>
      public enum EntryTag : int
      {
         StartCutSlope = 2,
         EndCutSlope = 3,
         StartFillSlope = 4,
         EndFillSlope = 5,
         StartDistance = 6,
         EndDistance = 7,
         ToElevation = 8,
         FullRange = 8
      }

      /// <summary>
      /// Status code for the missing-terrain error. ConstructTarget removes it at the start of
      /// every run and adds it again only when a radial-to-surface option finds no terrain, so the
      /// status reflects the latest construction.
      /// </summary>
      public enum ErrorTag : int
      {
         MissingTerrain = 100
      }

      #region members

      /// <summary>
      /// Option entries are held as fields, not as keyed entries. SetSlopeDefinition assigns the
      /// definition's own OptionEntry objects here, so the rule and that definition share them, and
      /// GetSlopeDefinition hands the same objects back.
      /// </summary>
      private Bentley.RalmeNo.Objects.OptionEntry<SideSlopeDefinition.SlopeTransitionMethod> m_transitionMethod;
      private Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeOption> m_sideSlopeOption;
      private Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeCutFillOption> m_cutFillOption;
      private Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeDirection> m_sideSlopeDirection;
      private Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeCornerOption> m_sideSlopeCornerOption;
      private Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeStrokeCornerOption> m_sideSlopeStrokeCornerOption;
      /// <summary>
      /// Defaults to true, meaning the whole reference is used, until SetSlopeDefinition replaces
      /// it with the definition's entry.
      /// </summary>
      private Bentley.RalmeNo.Objects.BoolEntry m_isFullRange = new Bentley.RalmeNo.Objects.BoolEntry(true);
      /// <summary>
      /// Default EntireElement keeps the start distance entry inactive in IsEntryActive until a
      /// distance definition or slope definition sets another method.
      /// </summary>
      private Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod =
         new Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
      private Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod =
         new Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
      /// <summary>
      /// Up/down options stay null until SetSlopeDefinition runs. They set the sign of slopes and
      /// elevations for the HorizontalDistance and VerticalDistantFromDesign options.
      /// </summary>
      private Bentley.RalmeNo.Objects.OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption> m_startUpDownOption;
      private Bentley.RalmeNo.Objects.OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption> m_endUpDownOption;

      #endregion members

      #region Constructor

      /// <summary>
      /// Leaves every reference, entry and option unset; only the field initializers apply.
      /// </summary>
      protected RuledSurfaceBySlopeDTMRule()
      {
      }

      /// <summary>
      /// Returns an instance made by the parameterless constructor, with no reference entity and no
      /// slope or distance entries.
      /// </summary>
      internal static RuledSurfaceBySlopeDTMRule Create()
      {
         return new RuledSurfaceBySlopeDTMRule();
      }

      /// <summary>
      /// Registers the reference, distance entries and slope entries, then creates the geometry.
      /// This overload adds no DTM or geometric-model reference, so the terrain can come only from
      /// whatever ReferenceDTM finds through other means.
      /// </summary>
      public RuledSurfaceBySlopeDTMRule(Bentley.RalmeNo.Model.CivilModel civilModel,
                                        LinearEntity referenceLinearEntity,
                                        SideSlopeDefinition sideSlopeDefinition,
                                        DistanceDefinition distanceDefinition,
                                        ILinearEntity3dFactory factory)
         : base(civilModel)
      {
         AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity, referenceLinearEntity);

         // A null distance definition is replaced by a new default one, so SetDistanceDefinition
         // always receives an object.
         if (distanceDefinition == null)
         {
            SetDistanceDefinition(new DistanceDefinition());
         }
         else
         {
            SetDistanceDefinition(distanceDefinition);
         }

         // Runs after SetDistanceDefinition, so the distance-method option fields end up as the
         // slope definition's objects. The values SetDistanceDefinition wrote went to the objects
         // held before this call.
         SetSlopeDefinition(sideSlopeDefinition);

         // Called last, so the references and entries are already in place when the geometry is
         // created.
         CreateGeometry(factory, false);
      }

      public RuledSurfaceBySlopeDTMRule(Bentley.RalmeNo.Model.CivilModel civilModel,
                                        LinearEntity referenceLinearEntity,
                                        SideSlopeDefinition sideSlopeDefinition,
                                        DistanceDefinition distanceDefinition,
                                        DTMEntity dtmEntity,
                                        ILinearEntity3dFactory factory)

         : base(civilModel)
      {
         AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceLinearEntity, referenceLinearEntity);

         if (distanceDefinition == null)
         {
            SetDistanceDefinition(new DistanceDefinition());
         }
         else
         {
            SetDistanceDefinition(distanceDefinition);
         }

         SetSlopeDefinition(sideSlopeDefinition);

         // The four radial-to-surface options project onto a terrain and so need one. An explicit
         // DTM entity is referenced directly. Otherwise the reference entity's geometric model is
         // referenced, and ReferenceDTM later takes its 3D space's default DTM from it.
         // ConstructTarget and GetSlopeDefinition repeat this same four-option test.
         if (sideSlopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurface ||
            sideSlopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithElevationLimit ||
            sideSlopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithHorizontalLimit ||
            sideSlopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithVerticalDistanceLimit)

         {
            if (dtmEntity != null)
            {
               this.AddMandatoryReferenceEntity((int)ReferenceTag.ReferenceDTM, dtmEntity);
            }
            else
            {
               this.AddMandatoryReferenceEntity((int)ReferenceTag.ReferencedGeometricModel, referenceLinearEntity.GeometricSpace.GeometricModel);
            }
         }

         CreateGeometry(factory, false);
      }

      #endregion constructor

      #region XFMLDoc properties

      /// <summary>
      /// These properties get or replace the option objects themselves. GetSlopeDefinition reads
      /// them on every construction, so a replaced object takes effect the next time the target is
      /// built.
      /// </summary>
      public Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeDirection> SideSlopeDirection
      {
         get { return m_sideSlopeDirection; }
         set { m_sideSlopeDirection = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeStrokeCornerOption> SideSlopeStrokeCornerOption
      {
         get { return m_sideSlopeStrokeCornerOption; }
         set { m_sideSlopeStrokeCornerOption = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<SideSlopeDefinition.SlopeTransitionMethod> SlopeTransitionMethod
      {
         get { return m_transitionMethod; }
         set { m_transitionMethod = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeOption> SideSlopeOption
      {
         get { return m_sideSlopeOption; }
         set { m_sideSlopeOption = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeCornerOption> SideSlopeCornerOption
      {
         get { return m_sideSlopeCornerOption; }
         set { m_sideSlopeCornerOption = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<Bentley.TerrainModelNET.DTMSideSlopeCutFillOption> SideSlopeCutFillOption
      {
         get { return m_cutFillOption; }
         set { m_cutFillOption = value; }
      }

      /// <summary>
      /// Read back as IsFullRange of the rebuilt definition; while its value is true,
      /// TruncateReferenceElement returns the reference geometry untouched.
      /// </summary>
      public Bentley.RalmeNo.Objects.BoolEntry FullRange
      {
         get { return m_isFullRange; }
         set { m_isFullRange = value; }
      }

      /// <summary>
      /// Null when no reference entity is registered; in that case ConstructTarget returns null and
      /// CheckIntegrity logs the gap.
      /// </summary>
      public LinearEntity ReferenceLinearEntity
      {
         get { return GetReferenceEntity<LinearEntity>((int)ReferenceTag.ReferenceLinearEntity); }
      }

      /// <summary>
      /// Prefers an explicitly referenced DTM. Otherwise it falls back to the default DTM entity of
      /// the referenced geometric model's 3D space, cast with as, so a default that is not a
      /// DTMEntity gives null. It returns null when neither reference yields a DTM.
      /// </summary>
      public DTMEntity ReferenceDTM
      {
         get {
            DTMEntity dtm = null;
            dtm = GetReferenceEntity<DTMEntity>((int)ReferenceTag.ReferenceDTM);

            if (dtm == null)
            {
               var model = GetReferenceEntity<GeometricModel>((int)ReferenceTag.ReferencedGeometricModel);

               if (model != null && model.ThreeDSpace != null && model.ThreeDSpace.DefaultDTMEntity != null)
               {
                  dtm = model.ThreeDSpace.DefaultDTMEntity as DTMEntity;
               }
            }
            return dtm;
         }
      }

      /// <summary>
      /// Up or Down at the start and end. Used to sign slopes in CalculateSlopePerPoint and
      /// elevations in the VerticalDistantFromDesign branch.
      /// </summary>
      public Bentley.RalmeNo.Objects.OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption> StartUpDownOption
      {
         get { return m_startUpDownOption; }
         set { m_startUpDownOption = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption> EndUpDownOption
      {
         get { return m_endUpDownOption; }
         set { m_endUpDownOption = value; }
      }

      #endregion XFMLDoc properties

      #region private methods

      /// <summary>
      /// Declares interest in the active 3D geometry of 2D references, which matches
      /// ConstructTarget reading ActiveLinearEntity3dValidBaseGeometry from a plan entity.
      /// </summary>
      protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
      {
         return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;
      }

      /// <summary>
      /// Builds the target as the combined slope-limit lines of all pieces of the reference. It
      /// returns null when the reference, its geometry or a needed terrain is missing, when no
      /// limit lines come out, or when a DTMException occurs.
      /// </summary>
      protected override Bentley.RalmeNo.LinearGeometry.LinearElement ConstructTarget()
      {
         // Cleared first so a missing-terrain error from an earlier run does not remain once a
         // terrain is found.
         this.RemoveObjectStatus((int)ErrorTag.MissingTerrain);

         if (this.ReferenceLinearEntity == null)
         {
            return null;
         }
         try
         {

            // Rebuilt from the rule's current entries each time; its ToDTMEntity is set only for
            // the radial-to-surface options.
            SideSlopeDefinition slopeDefinition = GetSlopeDefinition();

            Bentley.TerrainModelNET.DTM dtm = null;
            if (slopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurface ||
              slopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithElevationLimit ||
              slopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithHorizontalLimit ||
              slopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithVerticalDistanceLimit)
            {
               // No terrain for an option that projects onto one: the error status is recorded and
               // no target is produced.
               if (slopeDefinition.ToDTMEntity == null)
               {
                  this.AddObjectStatus("GEOMETRY", Bentley.RalmeNo.Model.ObjectStatusCategory.ObjectStatusCategoryType.Error, (int)ErrorTag.MissingTerrain, "RuledSurfaceBySlopeDTMRule", StringLocalizer.Instance.GetLocalizedString("MissingTerrain"), StringLocalizer.Instance.GetLocalizedString("MissingTerrainDescr"));

                  return null;
               }
               // Stays null for the other options, and that null is what BuildSideSlopeInputTable
               // passes as the DTM argument.
               dtm = slopeDefinition.ToDTMEntity.DTM;
            }

            var referenceGeometry = this.ReferenceLinearEntity;

            Bentley.RalmeNo.LinearGeometry.LinearElement refGeometry = null;

            // A 3D linear entity supplies its base geometry, and a 2D plan entity supplies its
            // active 3D base geometry. Any other entity type leaves refGeometry null, which ends
            // construction with no target.
            LinearEntity3d linEnt3d = referenceGeometry as LinearEntity3d;
            if (linEnt3d != null)
            {
               refGeometry = linEnt3d.BaseGeometry;
            }
            else
            {
               var linEnt2dInPlan = referenceGeometry as LinearEntity2dInPlan;
               if (linEnt2dInPlan != null)
               {
                  refGeometry = linEnt2dInPlan.ActiveLinearEntity3dValidBaseGeometry;
               }
            }

            if (refGeometry == null)
            {
               return null;
            }

            // Truncated before the gap test, so gaps are checked, and pieces stroked, on the
            // requested range only.
            refGeometry = this.TruncateReferenceElement(slopeDefinition, refGeometry);

            var complex = refGeometry as Bentley.RalmeNo.LinearGeometry.LinearComplex;
            bool hasGaps = false;
            int iGapHandling = 1;
            Bentley.RalmeNo.LinearGeometry.LinearElement[] eleSubArray = null;
            // A complex with gaps is split into its sub-elements, and each sub-element is stroked
            // and processed on its own; iGapHandling becomes their count. For example, a complex
            // with three sub-elements gives three point lists. Otherwise the loop runs once over
            // the whole reference.
            if (complex != null && complex.HasGaps())
            {
               hasGaps = true;
               eleSubArray = complex.GetSubLinearElements();
               iGapHandling = eleSubArray.GetLength(0);
            }

            Bentley.RalmeNo.LinearGeometry.LinearElementCollection collector = new Bentley.RalmeNo.LinearGeometry.LinearElementCollection();

            //strokes list preventing accessViolat after dtm.BrowseLinearFeatures which stops collec.
            var bigPointsArray = new System.Collections.Generic.List<DrappedPointList>();
            // All pieces are stroked into point lists before any DTM is calculated or browsed.
            for (int iCount = 0; iCount < iGapHandling; iCount++)
            {
               Bentley.RalmeNo.LinearGeometry.LinearPointCollection strokeReference = null;

               if (hasGaps)
               {
                  strokeReference = eleSubArray[iCount].StrokeByChord(Helpers.DefaultCurveStroking);
               }
               else if (refGeometry != null)
               {
                  strokeReference = refGeometry.StrokeByChord(Helpers.DefaultCurveStroking);
               }

               // No DTM is attached; the list serves only as the stroked points of one piece.
               DrappedPointList points = new DrappedPointList(null);
               foreach (Bentley.RalmeNo.LinearGeometry.LinearPoint pt in strokeReference)
               {
                  points.Add(pt);
               }

               bigPointsArray.Add(points);
            }

            foreach (DrappedPointList points in bigPointsArray)
            {
               // At least two points are needed because start and end slopes are written to index
               // 0 and to the last index, and these must be distinct.
               if (points != null && points.Count > 1)
               {
                  double[] cutSlope = new double[points.Count];
                  double[] fillSlope = new double[points.Count];

                  this.CalculateSlopePerPoint(ref cutSlope, ref fillSlope, points, slopeDefinition);

                  long startCode = -11111111111L;
                  long endCode = -22222222222L;

                  var slopeDirection = slopeDefinition.SideSlopeDirection.Value;

                  // When the first and last stroked points nearly coincide, the piece is treated
                  // as closed and the side is swapped: Right becomes Left, and any other direction
                  // becomes Right. A closed loop set to Right is therefore computed with Left.
                  if (Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.PointsNearEqual(points[0].Coordinates, points[points.Count - 1].Coordinates))
                  {
                     if (slopeDefinition.SideSlopeDirection.Value == Bentley.TerrainModelNET.DTMSideSlopeDirection.Right)
                     {
                        slopeDirection = Bentley.TerrainModelNET.DTMSideSlopeDirection.Left;
                     }
                     else
                     {
                        slopeDirection = Bentley.TerrainModelNET.DTMSideSlopeDirection.Right;
                     }
                  }

                  // Defaults are insertion corners with a stroke value of 1.0; only the Gap corner
                  // option switches to stroking with the helper's default corner stroke.
                  double cornerStroke = 1.0;
                  var cornerOption = Bentley.TerrainModelNET.DTMSideSlopeStrokeCornerOption.Insertion;

                  if (this.SideSlopeCornerOption.Value == Bentley.TerrainModelNET.DTMSideSlopeCornerOption.Gap)
                  {
                     cornerStroke = Helpers.DefaultSideSlopeCornerStroking;
                     cornerOption = Bentley.TerrainModelNET.DTMSideSlopeStrokeCornerOption.Stroking;
                  }


                  // One input per piece, built from the rule's corner option, the side chosen
                  // above, the point-to-point tolerance and fixed start and end codes.
                  Bentley.TerrainModelNET.DTMSideSlopeInput dtmSideSlopeInput = new Bentley.TerrainModelNET.DTMSideSlopeInput(slopeDirection,
                                                                                                                              this.SideSlopeCornerOption.Value,
                                                                                                                              cornerOption,
                                                                                                                              cornerStroke,
                                                                                                                              Helpers.DefaultPointToPointTolerance,
                                                                                                                              startCode,
                                                                                                                              endCode);

                  // Adds one side-slope entry per stroked point, of the kind the side slope option
                  // selects.
                  this.BuildSideSlopeInputTable(cutSlope, fillSlope, points, slopeDefinition, dtmSideSlopeInput, dtm);

                  Bentley.TerrainModelNET.DTM[] resultDTMs;

                  // Any exception from the calculation leaves resultDTMs null, so this piece adds
                  // nothing and the remaining pieces are still processed.
                  try
                  {
                     resultDTMs = dtmSideSlopeInput.CalculateSideSlopes();
                  }
                  catch
                  {
                     resultDTMs = null;
                  }

                  if (resultDTMs != null && resultDTMs.Length > 0)
                  {
                     // Each result DTM is browsed for SideslopeLimit features. The callback gets
                     // listInBrowse as its argument and appends one line string per usable
                     // feature, which is then moved into the collector.
                     foreach (var resultDtm in resultDTMs)
                     {
                        var critera = new Bentley.TerrainModelNET.LinearFeaturesBrowsingCriteria();

                        var del = new Bentley.TerrainModelNET.LinearFeaturesBrowsingDelegate(browseSlopeToeFeatures);

                        var listInBrowse = new System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LineString3d>();
                        resultDtm.BrowseLinearFeatures(critera, Bentley.TerrainModelNET.DTMFeatureType.SideslopeLimit, del, listInBrowse);

                        foreach (var lineString in listInBrowse)
                        {
                           collector.AddLinearElement(lineString);
                        }
                     }
                  }
               }
            }

            Bentley.RalmeNo.LinearGeometry.LinearElement reducedTarget = null;
            // No lines gives a null target, one line is returned as is, and several lines are
            // wrapped in a complex and unnested by the helper.
            if (collector.Count == 0)
            {
               reducedTarget = null;
            }
            else if (collector.Count == 1)
            {
               reducedTarget = collector.Item(0).LinearElement;
            }
            else
            {
               reducedTarget = Helpers.CreateUnnestedLinearElement(new Bentley.RalmeNo.LinearGeometry.LinearComplex(collector.CreateLinearElement()));
            }

            return reducedTarget;
         }
         catch (Bentley.TerrainModelNET.DTMException)
         {
            // Only a DTMException is turned into a null target here; other exception types
            // propagate to the caller.
            return null;
         }
      }

      /// <summary>
      /// Browse callback that turns one DTM feature into a line string. Undefined points are
      /// dropped, and a point nearly equal to the last kept point is skipped. For example, A, an
      /// undefined point, a point near A, then B yields A and B. A line string is added only when
      /// at least two points remain, and the callback always returns true.
      /// </summary>
      private bool browseSlopeToeFeatures(Bentley.TerrainModelNET.DTMFeatureInfo info, object oArg)
      {
         var points = info.Points;

         // The list arrives as the untyped user argument given to BrowseLinearFeatures.
         var listInBrowse = oArg as System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LineString3d>;
         var listPoints = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>(points.Length);

         foreach (var point in points)
         {
            if (!Bentley.RalmeNo.Geometry.Helper.IsPointUndefined(point))
            {
               if (listPoints.Count <= 0 || !Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.PointsNearEqual(point, listPoints[listPoints.Count - 1]))
               {
                  listPoints.Add(point);
               }
            }
         }

         if (listPoints.Count > 1)
         {
            var lineString = new Bentley.RalmeNo.LinearGeometry.LineString3d(listPoints.ToArray());

            if (lineString != null)
            {
               listInBrowse.Add(lineString);
            }
         }
         return true;
      }

      /// <summary>
      /// Cuts the reference to the start and end distances only when full range is off, both
      /// distance entries exist and the two values differ; otherwise it returns the element
      /// unchanged. Start is raised to 0 and end is lowered to the element length, so on a 100-long
      /// element, -5 and 120 give the partial element from 0 to 100.
      /// </summary>
      private Bentley.RalmeNo.LinearGeometry.LinearElement TruncateReferenceElement(SideSlopeDefinition slopeDefinition, Bentley.RalmeNo.LinearGeometry.LinearElement refGeometry)
      {
         if (slopeDefinition.IsFullRange.Value == false

            && slopeDefinition.StartDistance != null

            && slopeDefinition.EndDistance != null)
         {
            double startDist = slopeDefinition.StartDistance.Value;
            double endDist = slopeDefinition.EndDistance.Value;


            if (startDist != endDist)
            {
               if (startDist < 0)
               {
                  startDist = 0;
               }

               if (endDist > refGeometry.Length)
               {
                  endDist = refGeometry.Length;
               }

               return refGeometry.GetPartialByDistances(startDist, endDist, true);
            }
         }

         return refGeometry;
      }

      /// <summary>
      /// Fills per-point cut and fill slopes. The first and last points take the definition's start
      /// and end values, and interior points are blended between them by distance along, using the
      /// transition method. Every value passes the near-zero guard.
      /// </summary>
      private void CalculateSlopePerPoint(ref double[] cutSlope, ref double[] fillSlope, System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearPoint> points, SideSlopeDefinition slopeDefinition)
      {
         var lastPointIndex = points.Count - 1;
         Bentley.RalmeNo.LinearGeometry.LinearPoint startPoint = points[0];
         Bentley.RalmeNo.LinearGeometry.LinearPoint endPoint = points[lastPointIndex];

         // For these two options only cut slopes are used: their magnitude is signed by the
         // up/down option and copied into fill. For example, StartCutSlope -0.5 becomes 0.5 for Up
         // and -0.5 for Down.
         if (slopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.HorizontalDistance ||
            slopeDefinition.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.VerticalDistantFromDesign)
         {
            cutSlope[0] = System.Math.Abs(slopeDefinition.StartCutSlope.Value);
            // The guard runs before the sign flip, so a zero slope with Down becomes -0.001.
            this.checkSlopeIsNotZero(ref cutSlope[0]);
            if (slopeDefinition.StartUpDownOption.Value == SideSlopeDefinition.SideSlopeUpDownOption.Down)
            {
               cutSlope[0] = cutSlope[0] * -1.0;
            }

            fillSlope[0] = cutSlope[0];


            cutSlope[lastPointIndex] = System.Math.Abs(slopeDefinition.EndCutSlope.Value);
            this.checkSlopeIsNotZero(ref cutSlope[lastPointIndex]);
            if (slopeDefinition.EndUpDownOption.Value == SideSlopeDefinition.SideSlopeUpDownOption.Down)
            {
               cutSlope[lastPointIndex] = cutSlope[lastPointIndex] * -1.0;
            }

            fillSlope[lastPointIndex] = cutSlope[lastPointIndex];
         }
         else
         {
            // For the other options, cut and fill are taken separately with their signs as stored,
            // then each endpoint value is guarded against zero.
            cutSlope[0] = slopeDefinition.StartCutSlope.Value;
            fillSlope[0] = slopeDefinition.StartFillSlope.Value;

            cutSlope[lastPointIndex] = slopeDefinition.EndCutSlope.Value;
            fillSlope[lastPointIndex] = slopeDefinition.EndFillSlope.Value;

            this.checkSlopeIsNotZero(ref cutSlope[0]);
            this.checkSlopeIsNotZero(ref fillSlope[0]);
            this.checkSlopeIsNotZero(ref cutSlope[lastPointIndex]);
            this.checkSlopeIsNotZero(ref fillSlope[lastPointIndex]);
         }


         // Only lists with interior points need blending; with exactly two points the endpoint
         // values are the whole result.
         if (points.Count > 2)
         {
            // transition method : constant, parabolic or reverse symmetrical

            double distTotal = System.Math.Abs(endPoint.DistanceAlong - startPoint.DistanceAlong);

            double deltaCutSlope = cutSlope[lastPointIndex] - cutSlope[0];

            double deltaFillSlope = fillSlope[lastPointIndex] - fillSlope[0];

            int index = 0;

            for (index = 1; index < lastPointIndex; index++)
            {
               // Distance from the first point, so ratioDist runs from 0 toward 1 as distance
               // along grows.
               double dist = points[index].DistanceAlong - startPoint.DistanceAlong;
               double ratioDist = dist / distTotal;

               switch (slopeDefinition.TransitionMethod.Value)
               {
                  // Linear blend: with start 2, end 4 and ratio 0.25, the slope is 2 + 0.25 × 2 =
                  // 2.5.
                  case SideSlopeDefinition.SlopeTransitionMethod.Constant:
                     cutSlope[index] = cutSlope[0] + ratioDist * deltaCutSlope;
                     fillSlope[index] = fillSlope[0] + ratioDist * deltaFillSlope;
                     break;

                  // Two quadratic halves that meet at the midpoint value. With start 2, end 4
                  // (delta 2): ratio 0.25 gives 2 + 2 × 0.0625 × 2 = 2.25, ratio 0.5 gives 3, and
                  // ratio 0.75 gives 4 − 2 × 2 × 0.0625 = 3.75.
                  case SideSlopeDefinition.SlopeTransitionMethod.Parabolic:
                     if (ratioDist > 0.5)
                     {
                        cutSlope[index] = cutSlope[0] + deltaCutSlope - 2.0 * deltaCutSlope * ((distTotal - dist) * (distTotal - dist)) / (distTotal * distTotal);

                        fillSlope[index] = fillSlope[0] + deltaFillSlope - 2.0 * deltaFillSlope * ((distTotal - dist) * (distTotal - dist)) / (distTotal * distTotal);
                     }
                     else
                     {
                        cutSlope[index] = cutSlope[0] + 2.0 * ratioDist * ratioDist * deltaCutSlope;
                        fillSlope[index] = fillSlope[0] + 2.0 * ratioDist * ratioDist * deltaFillSlope;
                     }
                     break;

                  // S-shaped blend r²(3 − 2r): with start 2, end 4, ratio 0.25 gives 2 + 0.0625 ×
                  // 2.5 × 2 = 2.3125, and ratio 0.5 gives 3.
                  case SideSlopeDefinition.SlopeTransitionMethod.ReverseSymmetrical:
                     cutSlope[index] = cutSlope[0] + ratioDist * ratioDist * deltaCutSlope * (3.0 - 2.0 * ratioDist);
                     fillSlope[index] = fillSlope[0] + ratioDist * ratioDist * deltaFillSlope * (3.0 - 2.0 * ratioDist);
                     break;
               }

               // Also catches a transition value matching no case: the interior then keeps the
               // array's initial 0, which the guard turns into 0.001.
               this.checkSlopeIsNotZero(ref cutSlope[index]);
               this.checkSlopeIsNotZero(ref fillSlope[index]);
            }
         }
      }

        /// <summary>
        /// Adds one entry per point to the side-slope input, choosing the Add method by the side
        /// slope option. Projection is always radial outward, and the cut/fill option comes from
        /// the definition. The DTM argument is null unless ConstructTarget found a terrain for a
        /// radial-to-surface option. Options without a case add nothing.
        /// </summary>
        private void BuildSideSlopeInputTable(double[] cutSlope,
                                            double[] fillSlope,
                                            System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearPoint> points,
                                            SideSlopeDefinition slopeDefinition,
                                            Bentley.TerrainModelNET.DTMSideSlopeInput dtmSideSlopeInput,
                                            Bentley.TerrainModelNET.DTM clonedDTM)
      {
         var calculationOption = slopeDefinition.CutFillOption.Value;
         var radialOption = Bentley.TerrainModelNET.DTMSideSlopeRadialOption.RadialOutward;

         switch (slopeDefinition.SideSlopeOption.Value)
         {
            case Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurface:
               {
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToSurface(point.Coordinates, radialOption, calculationOption, clonedDTM, cutSlope[index], fillSlope[index]);

                     index++;
                  }
                  break;
               }

            // Uses ElevationOrDistance with its sign as stored, the same value for every point.
            case Bentley.TerrainModelNET.DTMSideSlopeOption.HorizontalToElevation:
               {
                  var elevation = slopeDefinition.ElevationOrDistance.Value;
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToElevation(point.Coordinates, radialOption, calculationOption, clonedDTM, cutSlope[index], fillSlope[index], elevation);

                     index++;
                  }
                  break;
               }

            // The distance is made positive, and only cut slopes are passed, since
            // CalculateSlopePerPoint already copied them into fill for this option.
            case Bentley.TerrainModelNET.DTMSideSlopeOption.HorizontalDistance:
               {
                  var distance = System.Math.Abs(slopeDefinition.ElevationOrDistance.Value);
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialOutHorizontalDistance(point.Coordinates, radialOption, calculationOption, clonedDTM, cutSlope[index], distance);

                     index++;
                  }
                  break;
               }

            // When start and end directions differ, the signed delta elevation is interpolated
            // along the piece. With value 2, start Up, end Down and points at distances 0, 5 and
            // 10, the deltas are 2, 0 and -2. When they match, every point gets the same value,
            // signed by the start option.
            case Bentley.TerrainModelNET.DTMSideSlopeOption.VerticalDistantFromDesign:
               if (
                  slopeDefinition.StartUpDownOption.Value != slopeDefinition.EndUpDownOption.Value)
               {
                  int index = 0;
                  int lastPointIndex = points.Count - 1;
                  double startElevation = System.Math.Abs(slopeDefinition.ElevationOrDistance.Value);
                  double endElevation = startElevation;

                  if (slopeDefinition.StartUpDownOption.Value == SideSlopeDefinition.SideSlopeUpDownOption.Down)
                  {
                     startElevation *= -1.0;
                  }
                  if (slopeDefinition.EndUpDownOption.Value == SideSlopeDefinition.SideSlopeUpDownOption.Down)
                  {
                     endElevation *= -1.0;
                  }

                  double[] elevationArray = new double[points.Count];
                  elevationArray[0] = startElevation;
                  elevationArray[lastPointIndex] = endElevation;

                  // Interior deltas use absolute distance along between the first and last points;
                  // the variable startPoint is reused for the last point and then for each
                  // interior point.
                  if (points.Count > 2)
                  {
                     var startPoint = points[0];
                     double startDist = startPoint.DistanceAlong;

                     startPoint = points[lastPointIndex];
                     double endDist = startPoint.DistanceAlong;

                     for (index = 1; index < lastPointIndex; index++)
                     {
                        startPoint = points[index];
                        elevationArray[index] = this.interpolateDouble(startDist, startElevation, endDist, endElevation, startPoint.DistanceAlong);
                     }
                  }

                  index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToDeltaElevation(point.Coordinates,
                                                                 radialOption,
                                                                 calculationOption,
                                                                 clonedDTM,
                                                                 cutSlope[index],
                                                                 fillSlope[index],
                                                                 elevationArray[index]);

                     index++;
                  }
               }
               else
               {
                  double elevation = System.Math.Abs(slopeDefinition.ElevationOrDistance.Value);

                  if (slopeDefinition.StartUpDownOption.Value == SideSlopeDefinition.SideSlopeUpDownOption.Down)
                  {
                     elevation *= -1.0;
                  }
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToDeltaElevation(point.Coordinates,
                                                                 radialOption,
                                                                 calculationOption,
                                                                 clonedDTM,
                                                                 cutSlope[index],
                                                                 fillSlope[index],
                                                                 elevation);

                     index++;
                  }
               }
               break;

            // The elevation limit keeps its stored sign, while the horizontal and vertical limits
            // below are made positive.
            case Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithElevationLimit:
               {
                  var elevation = slopeDefinition.ElevationOrDistance.Value;
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToSurfaceWithElevationLimit(point.Coordinates, radialOption, calculationOption, clonedDTM, cutSlope[index], fillSlope[index], elevation);
                     index++;
                  }
                  break;
               }

            case Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithHorizontalLimit:
               {
                  var horizLimit = System.Math.Abs(slopeDefinition.ElevationOrDistance.Value);
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToSurfaceWithHorizontalLimit(point.Coordinates, radialOption, calculationOption, clonedDTM, cutSlope[index], fillSlope[index], horizLimit);
                     index++;
                  }
                  break;
               }

            case Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithVerticalDistanceLimit:
               {
                  var vertLimit = System.Math.Abs(slopeDefinition.ElevationOrDistance.Value);
                  int index = 0;
                  foreach (var point in points)
                  {
                     dtmSideSlopeInput.AddRadialToSurfaceWithVerticalDistanceLimit(point.Coordinates, radialOption, calculationOption, clonedDTM, cutSlope[index], fillSlope[index], vertLimit);
                     index++;
                  }
                  break;
               }

            // Options outside these cases leave the input with no points.
            default:
               return;
         }
      }

        /// <summary>
        /// Copies a slope definition into the rule. Option entries are taken as the definition's
        /// own objects, while slope, distance and elevation values are stored as shallow copies
        /// under their entry keys.
        /// </summary>
        private void SetSlopeDefinition(SideSlopeDefinition sideSlopeDefinition)
      {
         this.m_sideSlopeOption = sideSlopeDefinition.SideSlopeOption;
         this.m_transitionMethod = sideSlopeDefinition.TransitionMethod;
         this.m_cutFillOption = sideSlopeDefinition.CutFillOption;
         this.m_sideSlopeDirection = sideSlopeDefinition.SideSlopeDirection;
         this.m_sideSlopeCornerOption = sideSlopeDefinition.SideSlopeCornerOption;
         this.m_sideSlopeStrokeCornerOption = sideSlopeDefinition.SideSlopeStrokeCornerOption;
         this.m_startDistanceMethod = sideSlopeDefinition.StartDistanceMethod;
         this.m_endDistanceMethod = sideSlopeDefinition.EndDistanceMethod;
         this.m_isFullRange = sideSlopeDefinition.IsFullRange;
         this.AddEntry((int)EntryTag.StartDistance, sideSlopeDefinition.StartDistance.ShallowCopy());
         this.AddEntry((int)EntryTag.EndDistance, sideSlopeDefinition.EndDistance.ShallowCopy());
         this.AddEntry((int)EntryTag.StartCutSlope, sideSlopeDefinition.StartCutSlope.ShallowCopy());
         this.AddEntry((int)EntryTag.EndCutSlope, sideSlopeDefinition.EndCutSlope.ShallowCopy());
         this.AddEntry((int)EntryTag.StartFillSlope, sideSlopeDefinition.StartFillSlope.ShallowCopy());
         this.AddEntry((int)EntryTag.EndFillSlope, sideSlopeDefinition.EndFillSlope.ShallowCopy());
         this.AddEntry((int)EntryTag.ToElevation, sideSlopeDefinition.ElevationOrDistance.ShallowCopy());
         this.m_startUpDownOption = sideSlopeDefinition.StartUpDownOption;
         this.m_endUpDownOption = sideSlopeDefinition.EndUpDownOption;
      }

      /// <summary>
      /// Rebuilds a definition from the rule's current options and keyed entries. The entries are
      /// cast to their expected types, and the terrain is resolved through ReferenceDTM only for
      /// the radial-to-surface options; otherwise null is passed.
      /// </summary>
      internal SideSlopeDefinition GetSlopeDefinition()
      {
         DTMEntity dtmEntity = null;
         if (this.SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurface ||
            SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithElevationLimit ||
            SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithHorizontalLimit ||
            SideSlopeOption.Value == Bentley.TerrainModelNET.DTMSideSlopeOption.RadialToSurfaceWithVerticalDistanceLimit)
         {
            dtmEntity = this.ReferenceDTM;
         }

         return new SideSlopeDefinition(this.SideSlopeDirection,
                                       this.SideSlopeOption,
                                       this.SlopeTransitionMethod,
                                       this.SideSlopeCutFillOption,
                                       this.SideSlopeCornerOption,
                                       this.SideSlopeStrokeCornerOption,
                                       this.StartDistanceMethod,
                                       this.EndDistanceMethod,
                                       this.FullRange,
                                       (DistanceAlongEntry)this.GetEntry((int)EntryTag.StartDistance),
                                       (DistanceAlongEntry)this.GetEntry((int)EntryTag.EndDistance),
                                       (SlopeEntry)this.GetEntry((int)EntryTag.StartCutSlope),
                                       (SlopeEntry)this.GetEntry((int)EntryTag.EndCutSlope),
                                       (SlopeEntry)this.GetEntry((int)EntryTag.StartFillSlope),
                                       (SlopeEntry)this.GetEntry((int)EntryTag.EndFillSlope),
                                       (SignedDistanceEntry)this.GetEntry((int)EntryTag.ToElevation),
                                       dtmEntity,
                                       this.StartUpDownOption,
                                       this.EndUpDownOption);
      }

      /// <summary>
      /// The start and end distance entries, matched by reference against the current keyed
      /// entries, are active only when their distance method is not EntireElement. All other
      /// entries are decided by the base rule.
      /// </summary>
      protected override bool IsEntryActive(Bentley.RalmeNo.Model.Entry entry)
      {
         DistanceAlongEntry distEntry = entry as DistanceAlongEntry;

         if (distEntry != null && this.StartDistance == distEntry)
         {
            return this.m_startDistanceMethod.Value != DistanceDefinitionMethod.EntireElement;
         }
         if (distEntry != null && this.EndDistance == distEntry)
         {
            return this.m_endDistanceMethod.Value != DistanceDefinitionMethod.EntireElement;
         }

         return base.IsEntryActive(entry);
      }

      /// <summary>
      /// Linear interpolation by distance. For example, distances 0 and 10 with values 2 and -2
      /// give 0 at distance 5. When the two distances nearly coincide, it returns the average of
      /// the two values to avoid dividing by near zero.
      /// </summary>
      private double interpolateDouble(double startDist, double startValue, double endDist, double endValue, double curDist)
      {
         double interpol;
         if (Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.DistancesNearEqual(startDist, endDist))
         {
            interpol = (startValue + endValue) * 0.5;
         }
         else
         {
            interpol = startValue + (curDist - startDist) * (endValue - startValue) / (endDist - startDist);
         }
         return interpol;
      }

      /// <summary>
      /// Replaces any slope near zero, within the comparison helper's tolerance, with 0.001, so the
      /// result is always non-zero and a replaced slope is positive.
      /// </summary>
      private void checkSlopeIsNotZero(ref double slope)
      {
         if (Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.SlopesNearEqual(slope, 0.0))
         {
            slope = 0.001;
         }
      }

      /// <summary>
      /// List of linear points with a read-only DTM attached at construction; being a List of
      /// LinearPoint, it can be passed where the slope methods expect one.
      /// </summary>
      private class DrappedPointList : System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearPoint>
      {
         public DrappedPointList(Bentley.TerrainModelNET.DTM dtm)
         {
            m_dtm = dtm;
         }

         private Bentley.TerrainModelNET.DTM m_dtm;

         internal Bentley.TerrainModelNET.DTM Dtm
         {
            get { return m_dtm; }
         }
      }

      #endregion private methods

      #region XFMLDoc Distance Mode

      /// <summary>
      /// SetDistanceDefinition writes Value on whatever object this property holds at the time, so
      /// the change is seen by any definition sharing that object.
      /// </summary>
      public Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
      {
         get { return m_startDistanceMethod; }
         set { m_startDistanceMethod = value; }
      }

      public Bentley.RalmeNo.Objects.OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
      {
         get { return m_endDistanceMethod; }
         set { m_endDistanceMethod = value; }
      }

      /// <summary>
      /// Null when SetDistanceDefinition has removed the entry because both methods are
      /// EntireElement.
      /// </summary>
      public DistanceAlongEntry StartDistance
      {
         get { return (DistanceAlongEntry)this.GetEntry((int)EntryTag.StartDistance); }
      }

      public DistanceAlongEntry EndDistance
      {
         get { return (DistanceAlongEntry)this.GetEntry((int)EntryTag.EndDistance); }
      }

      /// <summary>
      /// When both methods are EntireElement, the start and end distance entries are removed.
      /// Otherwise each is added, or replaced if present, with a shallow copy from the definition,
      /// end first and then start. The methods are written last.
      /// </summary>
      public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
      {
         if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement && distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement)
         {
            if (this.StartDistance != null)
            {
               this.RemoveEntry((int)EntryTag.StartDistance, this.StartDistance);
            }
            if (this.EndDistance != null)
            {
               this.RemoveEntry((int)EntryTag.EndDistance, this.EndDistance);
            }
         }
         else
         {
            if (this.EndDistance == null)
            {
               this.AddEntry((int)EntryTag.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
            }
            else
            {
               this.ReplaceEntry((int)EntryTag.EndDistance, this.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
            }

            if (this.StartDistance == null)
            {
               this.AddEntry((int)EntryTag.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
            }
            else
            {
               this.ReplaceEntry((int)EntryTag.StartDistance, this.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
            }
         }

         this.StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
         this.EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
      }

      #endregion XFMLDoc Distance Mode

      #region RalmeNo Code integrity
      /// <summary>
      /// After the base checks, it logs a missing reference linear entity, which is the same
      /// condition under which ConstructTarget returns null.
      /// </summary>
      protected override void CheckIntegrity(Bentley.RalmeNo.Objects.ModelIntegrityReport report)
      {
         base.CheckIntegrity(report);

         if (ReferenceLinearEntity == null)
         {
            report.AddLog(true, this, " : Missing ReferenceLinearEntity.");
         }
      }
      #endregion RalmeNo Code integrity

      private enum TargetTag : int
      {
         TargetRuledSurface = 1
      }

      /// <summary>
      /// Keys for the rule's references. The explicit DTM and the geometric model are alternatives
      /// set by the terrain-taking constructor, and ReferenceDTM reads them in that order.
      /// </summary>
      private enum ReferenceTag : int
      {
         ReferenceLinearEntity = 3,
         ReferenceDTM = 4,
         ReferencedGeometricModel = 5
      }
   }
}
