/*
 * Builds a closed 3d line from the outer boundary of the terrain model held by a DTM entity. The
 * public constructor stores the entity as the only mandatory reference under tag DTMElement and
 * creates the geometry at once through the factory. ConstructTarget asks the entity's DTM for its
 * boundary and wraps it in a ClosedLineString3d. A missing entity, a missing DTM or a DTMException
 * during that step all leave the rule with a null target.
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

namespace Bentley.RalmeNo.GeometryModel
{
   /// <summary>
   /// Represents a rule that constructs closed 3d geometry from the boundary of a DTM entity
   /// </summary>
   public class LinEnt3dByDTMEntityHullRule : BaseLinEnt3dRule
   {
      #region Constructor

      //This constructor is used for deserialization. The reference entities will be populated later by InitializeFromXml() function.
      protected LinEnt3dByDTMEntityHullRule() : base() { }

      /// <summary>
      /// Returns an empty rule from the protected constructor; the DTM entity reference is filled
      /// in later.
      /// </summary>
      internal static LinEnt3dByDTMEntityHullRule Create()
      {
         return new LinEnt3dByDTMEntityHullRule();
      }

      public LinEnt3dByDTMEntityHullRule(CivilModel civilModel,
                                            DTMEntity dtmEntity, ILinearEntity3dFactory factory)
          : base(civilModel)
      {
         base.AddMandatoryReferenceEntity((uint)ReferenceTags.DTMElement, dtmEntity);
         this.CreateGeometry(factory, true);
      }
      #endregion

      public enum ReferenceTags
      {
         DTMElement = 1
      }

      #region Referenced objects

      /// <summary>
      /// Gets Reference DTMEntity object
      /// </summary>
      public DTMEntity ReferenceDTMEntity
      {
         get
         {
            return base.GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMElement);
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
         if (ReferenceDTMEntity == null)
            return null;
         // The DTM is read once into a local, so the null check and GetBoundary use the same
         // object.
         var dtm = ReferenceDTMEntity.DTM;
         if (dtm == null)
             return null;
         ClosedLineString3d boundary = null;
         // A DTMException from GetBoundary or from the constructor is swallowed, so boundary stays
         // null and the rule yields no target. Other exception types still propagate.
         try
         {
             boundary = new ClosedLineString3d(dtm.GetBoundary());
         }
         catch (DTMException)
         {

         }
         return boundary;
      }

      protected override void CheckIntegrity(ModelIntegrityReport report)
      {
         base.CheckIntegrity(report);
         if (ReferenceDTMEntity == null)
            report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
      }
      #endregion
   }
}
