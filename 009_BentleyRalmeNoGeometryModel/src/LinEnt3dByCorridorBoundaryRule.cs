/*
 * Builds a closed 3d line from the exterior boundary of a referenced corridor, as a rule whose
 * target is always constructed. The public constructor stores the corridor as the only mandatory
 * reference under tag Corridor and creates the geometry at once through the factory.
 * ConstructTarget then reads the corridor's ExteriorBoundary3d and turns it into a
 * ClosedLineString3d. The integrity check adds a log entry when the corridor reference cannot be
 * found.
 */
using Bentley.RalmeNo.Model;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Services.Geometry;

using Bentley.GeometryNET;
using Bentley.Civil.RoadwayDesigner.Interface;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;

namespace Bentley.RalmeNo.GeometryModel
{
   public class LinEnt3dByCorridorBoundaryRule : BaseLinEnt3dRule
   {
      #region Constructor

      //This constructor is used for deserialization. The reference entities will be populated later by InitializeFromXml() function.
      protected LinEnt3dByCorridorBoundaryRule() : base() { }

      /// <summary>
      /// Returns an empty rule from the protected constructor; it has no corridor reference until
      /// one is filled in later.
      /// </summary>
      internal static LinEnt3dByCorridorBoundaryRule Create()
      {
         return new LinEnt3dByCorridorBoundaryRule();
      }

      public LinEnt3dByCorridorBoundaryRule(CivilModel civilModel,
                                            RoadwayDesigner.Corridor corridor,
                                            ILinearEntity3dFactory factory)
          : base(civilModel)
      {
         // The corridor is stored under key 1, the same key ReferenceCorridor reads back.
         base.AddMandatoryReferenceEntity((uint)ReferenceTags.Corridor, corridor);
         this.CreateGeometry(factory, true);
      }
      #endregion

      public enum ReferenceTags
      {
         Corridor = 1
      }

      #region Referenced objects

      /// <summary>
      /// Gets Reference Corridor object
      /// </summary>
      public RoadwayDesigner.Corridor ReferenceCorridor
      {
         get
         {
            return base.GetReferenceEntity<RoadwayDesigner.Corridor>((uint)ReferenceTags.Corridor);
         }
      }
      #endregion

      #region Override Rule members
      public override EvaluationMode EvaluationMode
      {
         get
         {
            return EvaluationMode.Constructed;
         }
      }
      #endregion

      #region Protected

      protected override LinearElement ConstructTarget()
      {
         if (ReferenceCorridor == null)
            return null;
         if (ReferenceCorridor.ExteriorBoundary3d == null)
             return null;
         // An open LineString3d becomes a new closed line over the same vertices. A
         // ClosedLineString3d is returned as the same object, with no copy. Any other geometry
         // type, or a missing corridor or boundary, gives no target.
         if (ReferenceCorridor.ExteriorBoundary3d.BaseGeometry is LineString3d)
            return new ClosedLineString3d((ReferenceCorridor.ExteriorBoundary3d.BaseGeometry as LineString3d).GetVertices());
         else if (ReferenceCorridor.ExteriorBoundary3d.BaseGeometry is ClosedLineString3d)
            return ReferenceCorridor.ExteriorBoundary3d.BaseGeometry as ClosedLineString3d;
         return null;
      }

      protected override void CheckIntegrity(ModelIntegrityReport report)
      {
         base.CheckIntegrity(report);
         if (ReferenceCorridor == null)
            report.AddLog(true, this, " : Missing ReferenceCorridor.");
      }
      #endregion
   }
}
