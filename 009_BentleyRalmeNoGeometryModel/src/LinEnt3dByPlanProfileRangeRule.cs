/*
 * Builds 3d geometry from a 2d in-plan linear entity for X and Y and a profile for Z, optionally
 * limited to a distance range. The plan reference, the profile and the stroking choice are handled
 * by the base plan-profile rule. The start and end distances follow the same entry scheme as the
 * 3d range rule. Cut distances are measured along the plan entity's base geometry, and
 * RangeGeometry converts them to distances along the extended interval geometry.
 * GetLinearPointCollection adds exact points at the cut distances and trims the collection to the
 * range. BaseGeometry turns the trimmed points of the uncut compound into a LineString3d.
 */
using System.Linq;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Services.Geometry;


using Bentley.GeometryNET;
using Bentley.GeometryNET.Grids;

namespace Bentley.RalmeNo.GeometryModel
{
   /// <summary>
   /// Represents a rule that constructs constructs 3d geometry with X, Y from 2d InPlan linear entity and Z from CompoundProfileEntity an intervall
   /// does not exceed the the InPlan extended interval
   /// </summary>
   public class LinEnt3dByPlanProfileRangeRule : LinEnt3dByPlanProfileRule
   {
      #region Fields

      /// <summary>
      /// Both ends default to EntireElement, so a rule made by the deserialization constructor is
      /// uncut until a definition is set.
      /// </summary>
      private OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
      private OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);

      #endregion

      #region Constructor

      //This constructor is used for deserialization. The reference entities will be populated later by InitializeFromXml() function.
      protected LinEnt3dByPlanProfileRangeRule() : base() { }

      internal static LinEnt3dByPlanProfileRangeRule Create()
      {
         return new LinEnt3dByPlanProfileRangeRule();
      }

      public LinEnt3dByPlanProfileRangeRule(CivilModel civilModel,
                                      LinearEntity2dInPlan refLinearEntity2dInPlan,
                                      ProfileEntity referenceProfile,
                                      DistanceDefinition distanceDefinition,
                                      ILinearEntity3dFactory factory,
                                      bool useReferenceStroking)
          : base(civilModel, refLinearEntity2dInPlan, referenceProfile, useReferenceStroking)
      {
         // The base constructor stores the plan and profile references first. The distance
         // definition is applied before the geometry is created.
         this.SetDistanceDefinition(distanceDefinition);
         this.CreateGeometry(factory, false);
      }

      #endregion

      #region Distance references

      /// <summary>
      /// Gets or sets distance definition method at the start of whole element
      /// </summary>
      public OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
      {
         get
         {
            return m_startDistanceMethod;
         }
         set
         {
            m_startDistanceMethod = value;
         }
      }

      /// <summary>
      /// Gets or sets distance definition method at the end of whole element
      /// </summary>
      public OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
      {
         get
         {
            return m_endDistanceMethod;
         }
         set
         {
            m_endDistanceMethod = value;
         }
      }
      /// <summary>
      /// Gets start starting distance, exists if element length is defined by start and end distances
      /// </summary>
      public DistanceAlongEntry StartDistance
      {
         get
         {
            return (DistanceAlongEntry)this.GetEntry((uint)EntryTag.StartDistance);
         }
      }

      /// <summary>
      /// Gets ending distance, exists if element length is defined by start and end distances
      /// </summary>
      public DistanceAlongEntry EndDistance
      {
         get
         {
            return (DistanceAlongEntry)this.GetEntry((uint)EntryTag.EndDistance);
         }
      }
      public double StartCutDistance
      {
         get
         {
            if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                return this.ReferenceLinearEntity2dInPlan.AdjustDistanceAlongThisToDistanceAlongBase(0.0);

            return StartDistance.Value;
         }
      }
      public double EndCutDistance
      {
         get
         {
            if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                return this.ReferenceLinearEntity2dInPlan.AdjustDistanceAlongThisToDistanceAlongBase(this.ReferenceLinearEntity2dInPlan.BaseIntervalExtendedGeometry.Length);

            return EndDistance.Value;
         }
      }
      public bool IsNeedsCutting
      {
         get
         {
            // Either cut end makes the whole element count as cut.
            if ((StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement) ||
               (EndDistanceMethod.Value != DistanceDefinitionMethod.EntireElement))
               return true;
            else
               return false;
         }
      }

      /// <summary>
      /// Gets the cut/uncut range geometry as LinearElement. The geometry distances are along extended 2d lin in plan
      /// </summary>
      public LinearElement RangeGeometry
      {
         get
         {
            // RangeGeometry returns null when there is no plan reference.
            if (ReferenceLinearEntity2dInPlan == null)
               return null;
            if (IsNeedsCutting)
            {
                // The cut distances are in base terms. They are converted to distances along the
                // extended geometry before that geometry is cut.
                var startdistance = this.ReferenceLinearEntity2dInPlan.AdjustDistanceAlongBaseToDistanceAlongExtended(this.StartCutDistance);
                var enddistance = this.ReferenceLinearEntity2dInPlan.AdjustDistanceAlongBaseToDistanceAlongExtended(this.EndCutDistance);
               return this.ReferenceLinearEntity2dInPlan.BaseIntervalExtendedGeometry.GetPartialByDistances(startdistance, enddistance);
            }
            else
                return this.ReferenceLinearEntity2dInPlan.BaseIntervalExtendedGeometry;
         }
      }
      public LinearElement PlanGeometry
      {
          get
          {
              // The plan entity's uncut base geometry; UncutCompoundElement pairs it with the
              // profile.
              return this.ReferenceLinearEntity2dInPlan.BaseGeometry;
          }
      }
      #endregion
      #region Operation
      /// <summary>
      /// As in the 3D range rule, existing distance entries are replaced when distances are used
      /// again, and missing entries are added from the definition.
      /// </summary>
      public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
      {
         if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement && distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement)
         {
            if (StartDistance != null)
               this.RemoveEntry((uint)EntryTag.StartDistance, this.StartDistance);

            if (EndDistance != null)
               this.RemoveEntry((uint)EntryTag.EndDistance, this.EndDistance);
         }
         else
         {
            if (this.EndDistance == null)
               this.AddEntry((uint)EntryTag.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
            else
               this.ReplaceEntry((uint)EntryTag.EndDistance, this.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
            if (this.StartDistance == null)
               this.AddEntry((uint)EntryTag.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
            else
               this.ReplaceEntry((uint)EntryTag.StartDistance, this.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
         }
         // The option entry objects are kept and only their values change, as in the 3d range
         // rule.
         this.StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
         this.EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
      }
      #endregion
      #region Protected

      /// <summary>
      /// compound range cut element for given range cut geometry
      /// </summary>
      public CompoundElement RangeCompoundElement
      {
         get
         {
            LinearElement rangeGeometry = this.RangeGeometry;
            ProfileElement profile = this.ReferenceProfileEntityGeometry;
            if (rangeGeometry == null || profile == null) return null;
            // A profile of zero length is treated like a missing one, and no compound is built.
            if (profile.Length == 0) return null;
            return new CompoundElement(rangeGeometry, profile);
         }
      }
      /// <summary>
      /// compound element for the uncut plan geometry
      /// </summary>
      public CompoundElement UncutCompoundElement
      {
         get
         {
             LinearElement rangeGeometry = this.PlanGeometry;
             ProfileElement profile = this.ReferenceProfileEntityGeometry;
             if (rangeGeometry == null || profile == null) return null;
             if (profile.Length == 0) return null;
             return new CompoundElement(rangeGeometry, profile);
         }
      }
      public override LinearElement BaseGeometry()
      {
            // The uncut compound is passed in, yet the override below still trims to the cut range
            // when IsNeedsCutting. A null or empty point collection gives no geometry.
            LinearPointCollection pointCollection = this.GetLinearPointCollection(this.UncutCompoundElement);
            if (pointCollection == null||pointCollection.Count==0) return null;
           return LineString3d.Create1(pointCollection.GetVertices());
      }
      public override LinearPointCollection GetLinearPointCollection(CompoundElement compound)
      {
         if (compound == null) return null;
         // The base rule supplies the stroked points of the compound. This override only adds the
         // range trimming.
         LinearPointCollection points = base.GetLinearPointCollection(compound);
         if (this.IsNeedsCutting)
         {
               // Points at the cut distances, with zero offset on the compound's plan, are
               // inserted so both range ends have exact vertices before SetRangeByDistances trims
               // the collection. RemoveDuplicates with the default tolerance then drops the extra
               // vertex when a cut falls on an existing point.
               LinearPoint startPoint = compound.PlanDefinition.GetPointAtDistanceOffset(this.StartCutDistance, 0.0);
               LinearPoint endPoint = compound.PlanDefinition.GetPointAtDistanceOffset(this.EndCutDistance, 0.0);
               points.InsertPoint(startPoint.Coordinates, true);
               points.InsertPoint(endPoint.Coordinates, true);
               points.SetRangeByDistances(this.StartCutDistance, this.EndCutDistance);
               points.RemoveDuplicates(Helpers.DefaultPointToPointTolerance);
         }
         return points;
      }

      protected override LinearElement ConstructTarget()
      {
         // The target is built exactly as in the base plan-profile rule.
         return base.ConstructTarget();
      }
      #endregion
      #region Entry - Tag
      /// <summary>
      /// These keys are shared by the entry properties and SetDistanceDefinition; changing a value
      /// would change which stored entry is read.
      /// </summary>
      private enum EntryTag
      {
         StartDistance = 1,
         EndDistance = 2
      }
      #endregion
   }
}
