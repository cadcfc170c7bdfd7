/*
 * Produces a 3d linear element from a referenced 3d linear entity, either the whole geometry or
 * only the part between two distances along it. Each end has a method held in an option entry. The
 * actual distances are kept as StartDistance and EndDistance entries only while at least one end
 * is not EntireElement, and SetDistanceDefinition keeps entries and methods in step.
 * StartCutDistance and EndCutDistance turn EntireElement ends into 0 and the full length.
 * ConstructTarget and RangeGeometry cut with those values. An owner holder links the rule to a
 * corridor element.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Services.Geometry;
using Bentley.RalmeNo.LinearGeometry.Regression;

using Bentley.GeometryNET;
using Bentley.GeometryNET.Grids;

namespace Bentley.RalmeNo.GeometryModel
{
   public class LinEnt3dByLinEnt3dRangeRule : BaseLinEnt3dRule
   {
      #region Fields

      /// <summary>
      /// Owner reads this holder's ObjectReference with an "as" cast, so Owner is null when the
      /// held object is not a BaseCorridorElement.
      /// </summary>
      private IObjectHolder m_ownerHolder = new ObjectHolder();
      /// <summary>
      /// Both ends default to EntireElement, so a rule made by the deserialization constructor
      /// covers the whole element until a definition is set.
      /// </summary>
      private OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
      private OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);

      #endregion

      #region Constructor

      //This constructor is used for deserialization. The reference entities will be populated later by InitializeFromXml() function.
      protected LinEnt3dByLinEnt3dRangeRule() : base() { }

      internal static LinEnt3dByLinEnt3dRangeRule Create()
      {
         return new LinEnt3dByLinEnt3dRangeRule();
      }

      public LinEnt3dByLinEnt3dRangeRule(CivilModel civilModel, LinearEntity refLinearEntity3d, DistanceDefinition distanceDefinition, ILinearEntity3dFactory factory)
          : base(civilModel)
      {
         base.AddMandatoryReferenceEntity((uint)ReferenceTag.LinearEntity3d, refLinearEntity3d);
         this.SetDistanceDefinition(distanceDefinition);
         this.CreateGeometry(factory, false);
      }
      /// <summary>
      /// isRefMandatory chooses whether the reference is registered as mandatory or as not
      /// mandatory. Otherwise this constructor matches the one above.
      /// </summary>
      public LinEnt3dByLinEnt3dRangeRule(CivilModel civilModel, LinearEntity refLinearEntity3d, DistanceDefinition distanceDefinition,
                                 ILinearEntity3dFactory factory, bool isRefMandatory)
          : base(civilModel)
      {
         if (isRefMandatory == true)
            base.AddMandatoryReferenceEntity((uint)ReferenceTag.LinearEntity3d, refLinearEntity3d);
         else
            base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.LinearEntity3d, refLinearEntity3d, false);

         this.SetDistanceDefinition(distanceDefinition);
         this.CreateGeometry(factory, false);
      }

      /// <summary>
      /// Builds from an existing LinearEntity3d template and an ownership flag instead of a
      /// factory.
      /// </summary>
      public LinEnt3dByLinEnt3dRangeRule(CivilModel civilModel, LinearEntity refLinearEntity3d, DistanceDefinition distanceDefinition, LinearEntity3d template, bool isOwned)
         : base(civilModel)
      {
         base.AddMandatoryReferenceEntity((uint)ReferenceTag.LinearEntity3d, refLinearEntity3d);
         this.SetDistanceDefinition(distanceDefinition);
         this.CreateGeometry(template, isOwned);
      }
      #endregion

      #region Parent Owner

      internal IObjectHolder OwnerHolder
      {
         get
         {
            return m_ownerHolder;
         }
         set
         {
            m_ownerHolder = value;
         }
      }
      public GeometryModel.RoadwayDesigner.BaseCorridorElement Owner
      {
         get
         {
            return m_ownerHolder.ObjectReference as GeometryModel.RoadwayDesigner.BaseCorridorElement;
         }
      }

      #endregion

      #region Referenced objects

      /// <summary>
      /// Gets Reference LinearEntity3d object
      /// </summary>
      public LinearEntity3d ReferenceLinearEntity3d
      {
         get
         {
            return base.GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.LinearEntity3d);
         }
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
               return 0.0;

            // A cut start reads the StartDistance entry. SetDistanceDefinition adds that entry
            // whenever either end is cut.
            return StartDistance.Value;
         }
      }
      public double EndCutDistance
      {
         get
         {
            if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
               return ReferenceLinearEntity3d.BaseGeometry.Length;

            return EndDistance.Value;
         }
      }
      public bool IsNeedsCutting
      {
         get
         {
            // One cut end is enough. Start cut with end EntireElement still cuts, from
            // StartDistance to the full length.
            if ((StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement) ||
               (EndDistanceMethod.Value != DistanceDefinitionMethod.EntireElement))
               return true;
            else
               return false;
         }
      }

      /// <summary>
      /// Gets the cut/uncut range geometry as LinearElement
      /// </summary>
      public LinearElement RangeGeometry
      {
         get
         {
            // When uncut, this returns the reference's own geometry object, not a clone, and it
            // does not check for a missing reference.
            if (IsNeedsCutting)
               return ReferenceLinearEntity3d.BaseGeometry.GetPartialByDistances(this.StartCutDistance, this.EndCutDistance);
            else
               return ReferenceLinearEntity3d.BaseGeometry;
         }
      }
      #endregion

      #region Operation
      public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
      {
         // Both entries are removed only when both ends are EntireElement. Otherwise both entries
         // are added or replaced, even for an end that stays EntireElement. The definition must
         // then carry both distances, because ShallowCopy is called on each.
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
         // Only the Value of the existing option entries changes; the entry objects themselves are
         // kept in both branches.
         this.StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
         this.EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
      }


      public void SetReferenceEntity3d(LinearEntity referenceElement)
      {
         // An existing reference is replaced in place. With none, the new one is added as not
         // mandatory. UpdateGeometry then rebuilds the target from it.
         if (ReferenceLinearEntity3d != null)
            base.ReplaceReferenceEntity((uint)ReferenceTag.LinearEntity3d, ReferenceLinearEntity3d, referenceElement);
         else
            base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.LinearEntity3d, referenceElement, false);

         this.UpdateGeometry();
      }
      #endregion

      #region Protected

      protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
      {
         return GeometricEntityReferencingRule.Linear2dReferenceInterest.IntervalGeometry;
      }
      protected override LinearElement ConstructTarget()
      {
         if (ReferenceLinearEntity3d == null)
            return null;
         if (ReferenceLinearEntity3d.BaseGeometry == null)
            return null;

         // Both paths give a new element, a partial copy or a clone, so the target does not share
         // the reference's geometry object.
         if (IsNeedsCutting)
            return ReferenceLinearEntity3d.BaseGeometry.GetPartialByDistances(this.StartCutDistance, this.EndCutDistance);
         else
            return ReferenceLinearEntity3d.BaseGeometry.Clone();

      }
      /// <summary>
      /// Besides the base checks, a log entry is added when the 3d reference cannot be found.
      /// </summary>
      protected override void CheckIntegrity(ModelIntegrityReport report)
      {
         base.CheckIntegrity(report);

         if (ReferenceLinearEntity3d == null)
            report.AddLog(true, this, " : Missing ReferenceLinearEntity3d.");
      }
      #endregion

      #region Reference Entity - Tag definitions
      private enum ReferenceTag
      {
         LinearEntity3d = 1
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
