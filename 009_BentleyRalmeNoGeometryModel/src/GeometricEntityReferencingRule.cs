/*
 * Provides change filtering for rules that reference geometric entities, and name and list lookups
 * for geometric entities across a geometric model and the models it references.
 * GeometricEntityReferencingRule builds its references from the base rule's ReferencedEntities
 * plus the point and distance-along entries it holds. A derived rule's
 * GetLinear2dReferenceInterest flags decide which changes to a referenced 2d linear count in
 * HasImpact. EntityLookupHelpers flattens a model and its references, depth first, into one list
 * through AddReferenceModelsToGeometricModelList and searches that list in order, so the given
 * model is searched before its references. The list methods route through GetGeometricEntities,
 * which removes duplicates by object key and keeps only layout entities that pass
 * YieldGeometricEntity.
 */
using System;
using System.Linq;
using System.Collections.Generic;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Persistence.Operators;

using Bentley.Logging;

using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;


using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.IO;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.GeometryModel.SuperElevation;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn;

namespace Bentley.RalmeNo.GeometryModel
{
  #region GeometricEntityReferencingRule
  /// <summary>
  /// Abstract base class for all rules which maintain references to one or multiple GeometricEntities.
  /// </summary>
  public abstract class GeometricEntityReferencingRule :  EnhancedRule
  {
    #region Constructors

    internal GeometricEntityReferencingRule() { }

    /// <summary>Initializes an instance.</summary>
    protected GeometricEntityReferencingRule(CivilModel civilModel)
      : base (civilModel)
    { }
    #endregion

    /// <summary>
    /// Implements a default for retrieving referenced geometric entities by filtering over the result of the ReferencedEntities property.
    /// </summary>
    /// <remarks>
    /// Returns all entities of type GeometricEntity referenced by this rule.
    /// </remarks>
    /// <returns>An IEnumerable of GeometricEntities which this rule maintains a reference to.</returns>
    protected virtual IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
    {
      // Filters the base ReferencedEntities, which yields mandatory references, non-mandatory
      // ones, tagged ones and then InternalReferencedEntities; entities that are not
      // GeometricEntity are skipped and duplicates are not removed.
      foreach (Entity entity in this.ReferencedEntities)
      {
        GeometricEntity referencedGeometricEntity = entity as GeometricEntity;
        if (referencedGeometricEntity != null)
          yield return referencedGeometricEntity;
      }
    }

    /// <summary>
    /// <see cref="GetReferencedGeometricEntities"/>
    /// </summary>
    public System.Collections.Generic.IEnumerable<GeometricEntity> ReferencedGeometricEntities { get { return this.GetReferencedGeometricEntities (); } }

    /// <summary>
    /// Flag values combine: for example IntervalGeometry | Active3dGeometry is 3, and each
    /// InterestedBy helper below tests its own bit with a mask. BaseGeometryOnly is 0, so it can't
    /// be tested as a bit and is checked by equality instead.
    /// </summary>
    [System.Flags]
    protected enum Linear2dReferenceInterest
    {
      BaseGeometryOnly = 0,
      IntervalGeometry = 1,
      Active3dGeometry = 2,
      ObjectSettings = 4,
    }

    /// <summary>
    /// Derived rules override this to widen which changes of a referenced 2d linear entity trigger
    /// the rule; the default of 0 makes HasImpact react only to application-data changes on it.
    /// </summary>
    protected virtual Linear2dReferenceInterest GetLinear2dReferenceInterest (LinearEntity2d entity) { return Linear2dReferenceInterest.BaseGeometryOnly; }

    private bool InterestedByObjectSettings (Linear2dReferenceInterest interest)
    {
      // Masks one bit: with interest 6 (Active3dGeometry | ObjectSettings), 6 & 4 == 4 gives true.
      return ((interest & Linear2dReferenceInterest.ObjectSettings) == Linear2dReferenceInterest.ObjectSettings);
    }

    private bool InterestedBy3dLinear (Linear2dReferenceInterest interest)
    {
      return ((interest & Linear2dReferenceInterest.Active3dGeometry) == Linear2dReferenceInterest.Active3dGeometry);
    }

    private bool InterestedByIntervalsExtension (Linear2dReferenceInterest interest)
    {
      return ((interest & Linear2dReferenceInterest.IntervalGeometry) == Linear2dReferenceInterest.IntervalGeometry);
    }

    /// <summary>
    /// True only when no flag at all is set; any combination such as 1 or 3 gives false.
    /// </summary>
    private bool InterestedByBaseGeometryOnly (Linear2dReferenceInterest interest)
    {
      return interest == Linear2dReferenceInterest.BaseGeometryOnly;
    }

    /// <summary>
    /// Lets code outside the rule ask whether this rule depends on the plan linear's active 3d
    /// geometry, using the same interest the rule reports to HasImpact.
    /// </summary>
    internal bool Requires3dGeometry (LinearEntity2dInPlan linearEntity2d)
    {
      Linear2dReferenceInterest interest = GetLinear2dReferenceInterest (linearEntity2d);
      return this.InterestedBy3dLinear (interest);
    }

    /// <summary>
    /// Decides whether a single change event should re-evaluate the rule. Events the base rule
    /// rejects stop here, geometric entities are filtered by kind and by the interest flags, and
    /// any other object is accepted unless it is a relationship change on the rule's
    /// TimeStampedRuleInterest.
    /// </summary>
    protected override bool HasImpact (ObjectChangeInfo changeInfo)
    {
      if (!base.HasImpact (changeInfo))
        return false;

      // Every branch for geometric entities returns from inside this block, so the
      // TimeStampedRuleInterest handling further down only runs for other objects.
      if (changeInfo.CLRObject is GeometricEntity)
      {
        var linearEntity2d = changeInfo.CLRObject as LinearEntity2d;
        if (linearEntity2d != null)
        {
          Linear2dReferenceInterest interest = GetLinear2dReferenceInterest (linearEntity2d);

          // An added relationship of class FeaturizedEntity__ObjectSettingsRule counts when the
          // rule asked for object settings; the class name must match exactly.
          if (this.InterestedByObjectSettings (interest) &&
            changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.Add &&
            ((IECNamed)changeInfo.RelationshipChangeInfo.RelationClass).Name == "FeaturizedEntity__ObjectSettingsRule")
            return true;

          // With a plain base-geometry interest the decision ends here: only application-data
          // changes on the linear count, and relationship or embedded changes are ignored.
          if (this.InterestedByBaseGeometryOnly (interest))
            return changeInfo.IsOnApplicationData;

          // The 3d interest applies only to plan linears, since only they carry an
          // ActiveLinearEntity3d.
          var linearEntity2dVersioned = changeInfo.CLRObject as LinearEntity2dInPlan;

          if (linearEntity2dVersioned != null)
          {
            if (this.InterestedBy3dLinear (interest))
            {
              // Counts a change to the embedded object that is currently the active 3d linear, or
              // any change on the relationship that designates the active 3d linear.
              if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == linearEntity2dVersioned.ActiveLinearEntity3d)
                return true;
              else if (changeInfo.IsOnRelationship && ((IECNamed)changeInfo.RelationshipChangeInfo.RelationClass).Name == "LinearEntity2dInPlan__LinearEntity3d_Active")
                return true;
            }
          }

          // Interval interest: the linear counts as changed when one of its interval linears
          // changes its application data or when an interval relationship changes.
          if (this.InterestedByIntervalsExtension (interest))
          {
            if (changeInfo.IsOnEmbedded)
            {
              // The embedded LinearEntity2d must name this linear as its BaseLinearEntity2d, which
              // identifies it as one of this linear's intervals.
              var linearEntity2dEmbedding = changeInfo.EmbeddedObjectChange.CLRObject as LinearEntity2d;
              if (linearEntity2dEmbedding != null && linearEntity2dEmbedding.BaseLinearEntity2d == linearEntity2d && changeInfo.EmbeddedObjectChange.IsOnApplicationData)
                return true;
            }

            // Any action on the interval relationship counts, so adding or removing an interval
            // triggers the rule.
            if (changeInfo.IsOnRelationship && ((IECNamed)changeInfo.RelationshipChangeInfo.RelationClass).Name == "LinearEntity2d__LinearEntity2d_Interval")
              return true;
          }
        }

        // Complex polygons also count an application-data change on an embedded object, which the
        // general check below would not catch.
        if (changeInfo.CLRObject is ComplexPolygon)
        {
          if (changeInfo.IsOnApplicationData ||
            (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.IsOnApplicationData))
            return true;
        }

        // Fallback for every other geometric entity and for linears whose flagged cases did not
        // match: only application-data changes count.
        if (changeInfo.IsOnApplicationData)
          return true;

        // no point in looking for a TimeStampedRuleInterest embedding, because there won't be one
        return false;
      }

      // first, see if we are dealing with an update to the TimeStampedRuleInterest:
      ObjectChangeInfo ruleInterestChangeInfo = null;
      // The rule's interest object can show up as the changed object itself or as an embedded
      // object of the changed object; both cases are normalized to one change info.
      if (changeInfo.CLRObject is TimeStampedRuleInterest)
        ruleInterestChangeInfo = changeInfo;
      else if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject is TimeStampedRuleInterest)
        ruleInterestChangeInfo = changeInfo.EmbeddedObjectChange;

      // update to the TimeStampedRuleInterest (absence of embedded object on rule on update represents nothing; same as no change)
      if (ruleInterestChangeInfo != null)
      {
        // Only relationship changes on the interest can be rejected; an added target or a target
        // updated to a LinearEntity2dInPlanShadow returns false, and every other change returns
        // true below.
        if (ruleInterestChangeInfo.IsOnRelationship)
        {
          // target changed; was this due to cached records that were updated? in that case, we'll restart anyway
          if (ruleInterestChangeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.Add)
            return false;

          // Both conditions are needed: an update whose target is not a LinearEntity2dInPlanShadow
          // still falls through to true.
          if (ruleInterestChangeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.Update &&
            ruleInterestChangeInfo.RelationshipChangeInfo.TargetCLRObject is LinearEntity2dInPlanShadow)
            return false;
        }
      }
      
      // be conservative, for example when embedded objects of the rule are added
      return true;
    }

    /// <seealso cref="InternalReferencedEntities"/>
    private IEnumerable<Entity> BaseInternalReferencedEntities { get { return base.InternalReferencedEntities; } }

    /// <summary>
    /// You may want to implement this property as an override of RetrieveReferencedChangeRoots, instead of overriding both specifically.
    /// </summary>
    internal virtual IEnumerable<GeometricEntity> GetAdditionalRoots ()
    {
      // Yields only the point element of each PointEntry; every other kind of entry adds nothing
      // to the roots.
      foreach (Entry entry in this.Entries)
      {
        var pointEntry = entry as PointEntry;
        if (pointEntry != null)
          yield return pointEntry.PointElement;
      }
    }

    /// <seealso cref="InternalReferencedEntities"/>
    protected override IEnumerable<Entity> InternalReferencedEntities
    {
      // Adds the entities held by entries before those of the base class. The base
      // ReferencedEntities skips nulls coming from here, so an entry without its element does not
      // show up as a reference.
      get
      {
        // yield our entries referenced entities
        foreach (Entry entry in this.Entries)
        {
          var pointEntry = entry as PointEntry;
          if (pointEntry != null)
            yield return pointEntry.PointElement;

          // A DistanceAlongEntry contributes its Parameter entity. An entry that is both kinds
          // would contribute both, because the two checks are independent.
          var sRevEntry = entry as DistanceAlongEntry;
          if (sRevEntry != null)
            yield return sRevEntry.Parameter;
        }

        // InternalReferencedEntities is an iterator, and C# flags base access from inside an
        // iterator body, so the base value is reached through the plain
        // BaseInternalReferencedEntities property.
        foreach (Entity entity in this.BaseInternalReferencedEntities)
          yield return entity;
      }
    }
  }
  #endregion

  #region EntityLookupHelpers
  /// <summary>
  /// Static name lookups and listings. Each "FromName" method returns the first entity whose name
  /// matches exactly with case-sensitive comparison, or null when an argument is null or nothing
  /// matches.
  /// </summary>
  public class EntityLookupHelpers
  {
    #region private methods

    /// <summary>
    /// Only plan linears own a long-section space, so any other LinearEntity yields null. The first
    /// profile in the name set with an equal name wins.
    /// </summary>
    public static ProfileEntity GetProfileElementFromName (string profileElementName, LinearEntity planElement)
    {
      if (profileElementName == null || planElement == null)
        return null;

      // Each link of the chain is null-checked in order, so a plan linear without a long-section
      // space or without a name set gives null instead of throwing.
      if (planElement as LinearEntity2dInPlan != null &&
          (planElement as LinearEntity2dInPlan).LongSectionSpace != null &&
          (planElement as LinearEntity2dInPlan).LongSectionSpace.ProfileEntityNameSet != null)
      {
        foreach (ProfileEntity item in (planElement as LinearEntity2dInPlan).LongSectionSpace.ProfileEntityNameSet)
        {
          if (item.Name != null && item.Name == profileElementName)
            return item;
        }
      }

      return null;
    }

    /// <summary>
    /// Same lookup as GetProfileElementFromName, but in the plan linear's superelevation space and
    /// its lane name set.
    /// </summary>
    public static SuperElevationLaneEntity GetSuperElevationLaneEntityFromName (string superElevationLaneElementName, LinearEntity planElement)
    {
      if (superElevationLaneElementName == null || planElement == null)
        return null;

      if (planElement as LinearEntity2dInPlan != null &&
          (planElement as LinearEntity2dInPlan).SuperElevationSpace != null &&
          (planElement as LinearEntity2dInPlan).SuperElevationSpace.SuperElevationLaneEntityNameSet != null)
      {
        foreach (SuperElevationLaneEntity item in (planElement as LinearEntity2dInPlan).SuperElevationSpace.SuperElevationLaneEntityNameSet)
        {
          if (item.Name != null && item.Name == superElevationLaneElementName)
            return item;
        }
      }

      return null;
    }

    /// <summary>
    /// Searches the given model first and then its references in depth-first order, so a corridor
    /// in the given model hides a reference corridor that has the same name.
    /// </summary>
    public static Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor GetCorridorFromName(string corridorName, GeometricModel geometricModel)
    {
      if (corridorName == null || geometricModel == null)
        return null;
        
      List<GeometricModel> geometricModelList = new List<GeometricModel>();
      geometricModelList.Add(geometricModel);
      AddReferenceModelsToGeometricModelList(geometricModel, geometricModelList);
        
      foreach (GeometricModel gm in geometricModelList)
      {
        if (gm != null && gm.CorridorSet != null && gm.CorridorSet.Corridors != null)
        {
          foreach (Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor in gm.CorridorSet.Corridors)
          {
            if (corridor.Name != null && corridor.Name == corridorName)
              return corridor;
          }
        }
      }
      return null;
    }


    /// <summary>
    /// Finds the first corridor named corridorName across the model and its references, then looks
    /// up the feature only in that corridor. A second corridor with the same name in a later model
    /// is never searched.
    /// </summary>
    public static LinearEntity GetReferenceFeatureFromName(string featureName, string corridorName, GeometricModel geometricModel)
    {
      if(featureName == null || corridorName == null || geometricModel == null)
        return null;

      Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor = null;

      if(geometricModel != null)
      {
        List<GeometricModel> geometricModelList = new List<GeometricModel>();
        geometricModelList.Add(geometricModel);
        AddReferenceModelsToGeometricModelList(geometricModel, geometricModelList);
        
        // Once a corridor is found, the inner break leaves the corridor loop and the check below
        // leaves the model loop, so the search stops at the first match.
        foreach (GeometricModel gm in geometricModelList)
        {
          if (gm != null && gm.CorridorSet != null && gm.CorridorSet.Corridors != null)
          {
            foreach (Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor c in gm.CorridorSet.Corridors)
            {
              if (c.Name != null && c.Name == corridorName)
              {
                corridor = c;
                break;
              }
            }
            
            if (corridor != null)
              break;
          }
        }
      }

      if(corridor != null)
      {
        return GetReferenceFeatureFromCorridorAndName(featureName, corridor);
      }
      return null;
    }

    /// <summary>
    /// Searches the corridor's linear entity name set for the first item whose name equals
    /// featureName exactly.
    /// </summary>
    public static LinearEntity GetReferenceFeatureFromCorridorAndName(string featureName, Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor)
    {
      if (featureName == null || corridor == null)
        return null;
        
      if (corridor != null && corridor.LinearEntityNameSet != null)
      {
        foreach (LinearEntity item in corridor.LinearEntityNameSet)
        {
          if (item.Name != null && item.Name == featureName)
            return item;
        }
      }
      return null;
    }

    /// <summary>
    /// Accepts either "section: name" or a bare name. The reference models are searched only when
    /// the given model has its own section name set; otherwise the result is null.
    /// </summary>
    public static SuperElevationNamedEntity GetSuperelevationFromName(string superelevationName, GeometricModel geometricModel)
    {
      if (superelevationName == null || geometricModel == null)
        return null;
        
      if (geometricModel.SuperElevationSectionNamedEntitySet != null)
      {
        string sectionName = string.Empty;
        string superelName = string.Empty;
        
        // Splits at the first ": ". For example, "Main: Lane A" gives section "Main" and name
        // "Lane A", and "Lane A" alone leaves the section empty so every section is searched.
        if (superelevationName.Contains(": "))
        {
          int index = superelevationName.IndexOf(": ");
          sectionName = superelevationName.Substring(0, index);
          superelName = superelevationName.Substring(index + 2);
        }
        else
        {
          superelName = superelevationName;
        }
        
        List<GeometricModel> geometricModelList = new List<GeometricModel>();
        geometricModelList.Add(geometricModel);
        AddReferenceModelsToGeometricModelList(geometricModel, geometricModelList);
        
        foreach (GeometricModel gm in geometricModelList)
        {
          if (gm != null && gm.SuperElevationSectionNamedEntitySet != null)
          {
            foreach (SuperElevationSectionNamedEntity superElevSection in gm.SuperElevationSectionNamedEntitySet)
            {
              // An empty section name matches every section. string.Compare with ignoreCase false
              // is a case-sensitive, culture-aware comparison.
              if (string.IsNullOrEmpty(sectionName) || string.Compare(sectionName, superElevSection.Name, false) == 0)
              {
                foreach (SuperElevationNamedEntity superEl in superElevSection.SuperElevationNameSet)
                {
                  // An empty superelevation name, as in "Main: ", never matches, so the method
                  // returns null.
                  if(!string.IsNullOrEmpty(superelName) && string.Compare(superelName, superEl.Name, false) == 0)
                  {
                    return superEl;
                  }
                }
              }
            }
          }
        }
      }
      return null;
    }
    
    /// <summary>
    /// Appends every reference model reachable from geometricModel in depth-first preorder.
    /// geometricModel must be non-null, because GetReferenceModels is called on it directly.
    /// </summary>
    public static void AddReferenceModelsToGeometricModelList(GeometricModel geometricModel, List<GeometricModel> geometricModelList)
    {
      // Takes a copy of the reference models before the recursive calls below run.
      List<GeometricModel> referenceModels = new List<GeometricModel>(geometricModel.GetReferenceModels());
      
      foreach (GeometricModel model in referenceModels)
      {
        // The Contains check keeps each model once and stops the recursion on cyclic references.
        // For example, if A references B and C and B references C, the list becomes A, B, C: C is
        // added while visiting B and skipped when A reaches it.
        if (!geometricModelList.Contains(model))
        {
          geometricModelList.Add(model);
          AddReferenceModelsToGeometricModelList(model, geometricModelList);
        }
      }
    }
    #endregion

    #region public methods

    /// <summary>
    /// Retrieves a surface element from name
    /// Looks into reference model
    /// </summary>
    /// <param name="surfaceName"></param>
    /// <param name="geometricModel"></param>
    /// <returns>The surface with the specifed name</returns>
    public static SurfaceEntity GetSurfaceFromName (string surfaceName, GeometricModel geometricModel)
    {
      // The given model is searched before its references, and the first surface whose name
      // matches exactly is returned.
      if (surfaceName == null || geometricModel == null )
        return null;
      List<GeometricModel> gmList = new List<GeometricModel>();
      gmList.Add (geometricModel);
      AddReferenceModelsToGeometricModelList (geometricModel, gmList);
      foreach (GeometricModel gm in gmList)
      {
        if (gm != null && gm.SurfaceEntityNameSet != null && gm.SurfaceEntityNameSet != null)
        {
          foreach (SurfaceEntity se in gm.SurfaceEntityNameSet)
          {
            if (se.Name != null && se.Name == surfaceName )
              return se;
          }
        }
      }
      return null;
    }

    /// <summary>
    /// Retrieve a LinearEntity2d from name
    /// Look into the PlanSpaces of the reference model
    /// </summary>
    /// <param name="name">The name of the linear to retrieve.</param>
    /// <param name="model">The model from which retreive the LinearEntity2d.</param>
    /// <returns>The name of the LinearEntity2d. Can be Null</returns>
    public static LinearEntity2dInPlan GetLinearEntity2dInPlanFromName(string name, GeometricModel geometricModel, IObjectSpace objectSpace = null)
    {
      // Starts the recursive search with an empty logical-name prefix and an empty set of visited
      // models; objectSpace is optional.
      if (name == null || geometricModel == null)
        return null;

      HashSet<string> parsedModels = new HashSet<string>();
      return GetLinearEntity2dInPlanFromName(geometricModel, objectSpace, name, string.Empty, parsedModels);
    }

    /// <summary>
    /// Retrieve a LinearEntity2d from name.
    /// Recursively look into the PlanSpaces of a GeometricModel and all its references
    /// </summary>
    /// <param name="geometricModel">The model from which retreive the LinearEntity2d.</param>
    /// <param name="objectSpace">The objectSpace.</param>
    /// <param name="name">The name of the linear to retrieve.</param>
    /// <param name="prevLogicalRef">The current logical name.</param>
    /// <param name="parsedModels">A list of already parsed models. This helps avoiding cyclic references.</param>
    /// <returns></returns>
    private static LinearEntity2dInPlan GetLinearEntity2dInPlanFromName(GeometricModel geometricModel, IObjectSpace objectSpace, string name, string prevLogicalRef, HashSet<string> parsedModels)
    {
      // We first look for the LinearEntity2d in the PlanSpace of the GeometricModel.
      LinearEntity2dInPlan result = null;
      DgnModelRef mainDgnModelRef = null;
      ElementHolder eh = null;

      // When an object space is given, the model's element holder supplies its DGN model ref,
      // which is needed to match attachments and build logical-name prefixes. Without an object
      // space, only direct name lookups and recursion take place.
      if (objectSpace != null)
      {
        objectSpace.TryGetExtendedData(geometricModel, out eh);
        mainDgnModelRef = eh.Element.DgnModelRef;
      }

      // A match in the model's own plan space is returned before any reference is looked at.
      result = geometricModel.PlanSpace.GetLinearEntity2dInPlan(name);

      if (result != null)
        return result;

      // We could not find the LinearEntity2d. We will look in the references...
      foreach (GeometricModel referenceGM in geometricModel.GetReferenceModels())
      {
        if (referenceGM != null)
        {
          // Each reference starts from the prefix this level received, so a logical name found for
          // one attachment does not leak into its siblings.
          string currentPrevLogicalRef = prevLogicalRef;

          if (result == null)
          {
            result = referenceGM.PlanSpace.GetLinearEntity2dInPlan(name);
          }

          if (result == null)
          {
            string logicalName = string.Empty;
            bool guarded = false;

            // Matching an attachment requires DGN data. It finds the main model's attachment that
            // points at the same file name and the same model name as this reference, and takes
            // that attachment's logical name.
            if (mainDgnModelRef != null && eh.Element.DgnModelRef.GetDgnFile() != null)
            {
              objectSpace.TryGetExtendedData(referenceGM, out eh);
              string file_ = eh.Element.DgnModelRef.GetDgnFile().GetFileName();

              // We compare the file name of the main DGN and the file name of the attached DGN.
              // We also compare the name of the sub-model whitin the attached DGN.
              // If everything matches, we can determine the logicalName.

              IDgnAttachmentCollection dgnAttachmentCollection = mainDgnModelRef.GetDgnAttachments();

              foreach (DgnAttachment model in dgnAttachmentCollection)
              {
                if (model.GetDgnFile() != null &&
                    model.GetDgnFile().GetFileName().Equals(file_) &&
                    model.AttachModelName.Equals(eh.Element.DgnModelRef.GetDgnModel().ModelName))
                {
                  logicalName = model.LogicalName;

                  // Logical names build a dotted prefix. For example, with name "R1.R2.CL", this
                  // level adds "R1." and looks up "R2.CL" in the reference; one level deeper, the
                  // prefix becomes "R1.R2." and "CL" is looked up.
                  if (!string.IsNullOrEmpty(logicalName))
                  {
                    // The logical name is only relevant if we have nested references.
                    currentPrevLogicalRef = prevLogicalRef + logicalName + ".";

                    // Only names that begin with the accumulated prefix are trimmed and retried.
                    // Other names keep the full-name lookup already done above.
                    if (name.StartsWith(currentPrevLogicalRef))
                    {
                      string nameAdjusted = name.Substring(currentPrevLogicalRef.Length);
                      result = referenceGM.PlanSpace.GetLinearEntity2dInPlan(nameAdjusted);

                      if (result != null)
                        return result;
                    }
                  }

                  // parsedModels is used to determine whether we have already parsed this model.
                  // If we have, this means we have a cyclic reference, which we do not want to parse.

                  string modelFullName = file_ + ":" + model.AttachModelName;

                  // A "file:model" key that was already visited means a cycle, and the whole
                  // search at this level ends with null.
                  if (parsedModels.Contains(modelFullName))
                    return null;

                  parsedModels.Add(modelFullName);
                  guarded = true;
                  break;
                }
              }
            }

            // Without a "file:model" key, the model instance itself marks it as visited.
            if (!guarded && !parsedModels.Add("#" + System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(referenceGM)))
              continue;

            // recursively look at the references
            result = GetLinearEntity2dInPlanFromName(referenceGM, objectSpace, name, currentPrevLogicalRef, parsedModels);

            // The first hit from any depth is returned right away, so earlier references take
            // precedence over later ones.
            if (result != null)
              return result;
          }
        }
      }

      // Reached when no reference produced a match, in which case result is null.
      return result;
    }

    /// <summary>
    /// Looks up the name in each model's 3d space, in the same order as the other lookups, and
    /// skips models that have no 3d space.
    /// </summary>
    public static LinearEntity3d GetLinearEntity3dFromName(string name, GeometricModel geometricModel)
    {
      if (name == null || geometricModel == null)
        return null;

      List<GeometricModel> gmList = new List<GeometricModel>();
      gmList.Add(geometricModel);
      AddReferenceModelsToGeometricModelList(geometricModel, gmList);
      foreach (GeometricModel gm in gmList)
      {
        if (gm != null && gm.ThreeDSpace != null)
        {
          LinearEntity3d item = gm.ThreeDSpace.GetLinearEntity3d(name);
          if (item != null)
            return item;
        }
      }
      return null;
    }

    #region Get list

    /// <summary>
    /// Includes the corridors of reference models by default.
    /// </summary>
    public static IEnumerable<Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor> GetCorridors(GeometricModel geometricModel)
    {
      return GetCorridors(geometricModel, true);
    }

    /// <summary>
    /// Lazy iterator: nothing is searched until the result is enumerated. Null corridors are
    /// skipped, and a null model yields an empty sequence.
    /// </summary>
    public static IEnumerable<Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor> GetCorridors(GeometricModel geometricModel, bool includeReferenceModels)
    {
      if (geometricModel != null)
      {
        List<GeometricModel> geometricModelList = new List<GeometricModel>();
        geometricModelList.Add(geometricModel);

        if(includeReferenceModels)
          AddReferenceModelsToGeometricModelList(geometricModel, geometricModelList);

        foreach (GeometricModel gm in geometricModelList)
        {
          foreach (Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor in gm.CorridorSet.Corridors)
          {
            if (corridor != null)
              yield return corridor;
          }
        }
      }
    }

    // Get All Linears2D within attached GeometricModels as well
    public static IEnumerable<LinearEntity2dInPlan> GetLinearEntity2dInPlans(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      // Defaults to including reference models; the plan space and the linear name set supply the
      // entities.
      return GetLinearEntity2dInPlans(geometricModel, objectSpace, true);
    }

    public static IEnumerable<LinearEntity2dInPlan> GetLinearEntity2dInPlans(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      // PlanSpace as the space type makes GetGeometricEntities read each model's PlanSpace.
      return GetGeometricEntities<LinearEntity2dInPlan, PlanSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    public static IEnumerable<ProfileEntity> GetProfileEntities(LinearEntity2dInPlan linearEntity2dInPlan)
    {
      return GetProfileEntities(linearEntity2dInPlan, true);
    }
    
    /// <summary>
    /// Lists the profiles of the plan linear's long-section space, filtered by
    /// YieldGeometricEntity. A null linear or a missing space yields nothing.
    /// </summary>
    public static IEnumerable<ProfileEntity> GetProfileEntities(LinearEntity2dInPlan linearEntity2dInPlan, bool includeReferenceModels)
    {
      if (linearEntity2dInPlan != null && linearEntity2dInPlan.LongSectionSpace != null)
      {
        foreach (ProfileEntity profileEntity in GetGeometricEntitiesFromSpace<ProfileEntity>(linearEntity2dInPlan.LongSectionSpace))
        {
          yield return profileEntity;
        }
      }
    }

    public static IEnumerable<LinearEntity3d> GetLinearEntity3ds(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      return GetLinearEntity3ds(geometricModel, objectSpace, true);
    }
    
    public static IEnumerable<LinearEntity3d> GetLinearEntity3ds(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      return GetGeometricEntities<LinearEntity3d, ThreeDSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    public static IEnumerable<PointEntity2d> GetPointEntity2ds(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      return GetPointEntity2ds(geometricModel, objectSpace, true);
    }
    
    public static IEnumerable<PointEntity2d> GetPointEntity2ds(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      return GetGeometricEntities<PointEntity2d, PlanSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    public static IEnumerable<PointEntity3d> GetPointEntity3ds(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      return GetPointEntity3ds(geometricModel, objectSpace, true);
    }
    
    public static IEnumerable<PointEntity3d> GetPointEntity3ds(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      return GetGeometricEntities<PointEntity3d, ThreeDSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    public static IEnumerable<DTMEntity> GetDTMEntities(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      return GetDTMEntities(geometricModel, objectSpace, true);
    }
    
    public static IEnumerable<DTMEntity> GetDTMEntities(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      return GetGeometricEntities<DTMEntity, ThreeDSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    public static IEnumerable<MeshSurfaceEntity> GetMeshSurfaceEntities(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      return GetMeshSurfaceEntities(geometricModel, objectSpace, true);
    }
    
    public static IEnumerable<MeshSurfaceEntity> GetMeshSurfaceEntities(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      return GetGeometricEntities<MeshSurfaceEntity, ThreeDSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    public static IEnumerable<ScalableMeshEntity> GetScalableMeshEntities(GeometricModel geometricModel, IObjectSpace objectSpace)
    {
      return GetScalableMeshEntities(geometricModel, objectSpace, true);
    }
    
    public static IEnumerable<ScalableMeshEntity> GetScalableMeshEntities(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
    {
      return GetGeometricEntities<ScalableMeshEntity, ThreeDSpace>(geometricModel, objectSpace, includeReferenceModels);
    }

    /// <summary>
    /// Shared implementation of the list methods. For each model in search order, it yields
    /// matching entities first from the space chosen by S and then from the name set chosen by T.
    /// Each object key is yielded once per enumeration, and objectSpace must be non-null whenever
    /// the model is.
    /// </summary>
    private static IEnumerable<T> GetGeometricEntities<T, S>(GeometricModel geometricModel, IObjectSpace objectSpace, bool includeReferenceModels)
                                                            where T : GeometricEntity
                                                            where S : GeometricSpace
    {
      if (geometricModel != null)
      {
        // Used only as a set of keys that were already yielded; the stored values stay null.
        Dictionary<Bentley.RalmeNo.Objects.ObjectKey, Bentley.RalmeNo.Objects.ObjectKey> foundEntityObjectKeys = new Dictionary<Bentley.RalmeNo.Objects.ObjectKey, Bentley.RalmeNo.Objects.ObjectKey>();
        List<GeometricModel> geometricModelList = new List<GeometricModel>();
        geometricModelList.Add(geometricModel);
        
        if(includeReferenceModels)
          AddReferenceModelsToGeometricModelList(geometricModel, geometricModelList);
        
        foreach (GeometricModel gm in geometricModelList)
        {
          if (gm != null)
          {
            GeometricSpace geometricSpace = null;
            // Only PlanSpace and ThreeDSpace are mapped. Any other S leaves the space null, so
            // only the name set contributes.
            if (typeof(S) == typeof(PlanSpace))
            {
              geometricSpace = gm.PlanSpace;
            } 
            else if (typeof(S) == typeof(ThreeDSpace))
            {
              geometricSpace = gm.ThreeDSpace;
            }

            // First we look in the geometric space.
            foreach (T geometricEntity in GetGeometricEntitiesFromSpace<T>(geometricSpace))
            {
              Bentley.RalmeNo.Objects.ObjectKey objectKey = objectSpace.GetObjectKey(geometricEntity);
              Bentley.RalmeNo.Objects.ObjectKey res = null;

              // Entities that have no object key can't be deduplicated, so they are always
              // yielded, even if they appear both in the space and in the name set.
              if (objectKey == null || !foundEntityObjectKeys.TryGetValue(objectKey, out res))
              {
                if (objectKey != null)
                  foundEntityObjectKeys.Add(objectSpace.GetObjectKey(geometricEntity), null);
                
                yield return geometricEntity;
              }
            }
            
            // Then we look in the model's appropriate name set
            NamedEntitySetReferencing nameSet = null;
            // IsSubclassOf is strict, so T must derive from the base type and can't be the base
            // type itself. When several checks match, the last assignment wins.
            if (typeof(T).IsSubclassOf(typeof(LinearEntity)))
              nameSet = gm.LinearEntityNameSet;
            if (typeof(T).IsSubclassOf(typeof(PointEntity)))
              nameSet = gm.PointEntityNameSet;
            if (typeof(T).IsSubclassOf(typeof(SolidEntity)))
              nameSet = gm.SolidEntityNameSet;
            if (typeof(T).IsSubclassOf(typeof(SurfaceEntity)))
              nameSet = gm.SurfaceEntityNameSet;
            // The featurized name set is used only when none of the more specific name sets
            // applied.
            if (nameSet == null && typeof(T).IsSubclassOf(typeof(FeaturizedEntity)))
              nameSet = gm.FeaturizedEntityNameSet;
            
            // Name-set entities go through the same key check, so an entity already yielded from
            // the space is not yielded again.
            foreach (T geometricEntity in GetGeometricEntitiesFromNameSet<T>(nameSet))
            {
              Bentley.RalmeNo.Objects.ObjectKey objectKey = objectSpace.GetObjectKey(geometricEntity);
              Bentley.RalmeNo.Objects.ObjectKey res = null;
              
              if (objectKey == null || !foundEntityObjectKeys.TryGetValue(objectKey, out res))
              {
                if (objectKey != null)
                  foundEntityObjectKeys.Add(objectSpace.GetObjectKey(geometricEntity), null);
                
                yield return geometricEntity;
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Returns the entities of type T held by a space, keeping those that pass
    /// YieldGeometricEntity. The types compare exactly, so a subclass of DTMEntity, for example,
    /// takes the generic path.
    /// </summary>
    private static IEnumerable<T> GetGeometricEntitiesFromSpace<T>(GeometricSpace geometricSpace)
                                                                  where T : GeometricEntity
    {
      if (geometricSpace != null)
      {
        // DTM, scalable-mesh and mesh-surface entities are read from dedicated ThreeDSpace lists.
        // A plan space passed with these types yields nothing.
        if (typeof(T) == typeof(DTMEntity))
        {
          // We care only about layout entities and entities having geometry
          ThreeDSpace threeDSpace = geometricSpace as ThreeDSpace;

          if (threeDSpace != null)
          {
            foreach (T entity in threeDSpace.DTMEntityList)
            {
              if (YieldGeometricEntity(entity))
                yield return entity;
            }
          }
        }
        else if (typeof(T) == typeof(ScalableMeshEntity))
        {
          // We care only about layout entities and entities having geometry
          ThreeDSpace threeDSpace = geometricSpace as ThreeDSpace;

          if (threeDSpace != null)
          {
            foreach (T entity in threeDSpace.ScalableMeshEntityList)
            {
              if (YieldGeometricEntity(entity))
                yield return entity;
            }
          }
        }
        else if (typeof(T) == typeof(MeshSurfaceEntity))
        {
          // We care only about layout entities and entities having geometry
          ThreeDSpace threeDSpace = geometricSpace as ThreeDSpace;

          if (threeDSpace != null)
          {
            foreach (T entity in threeDSpace.MeshSurfaceEntityList)
            {
              if (YieldGeometricEntity(entity))
                yield return entity;
            }
          }
        }
        else
        {
          // Every other entity type is gathered through the space's generic
          // GetGeometricEntities<T>.
          foreach (T entity in geometricSpace.GetGeometricEntities<T>())
          {
            // We care only about layout entities and entities having geometry
            if (YieldGeometricEntity(entity))
              yield return entity;
          }
        }
      }
    }

    /// <summary>
    /// Yields the items of a name set that are of type T and pass YieldGeometricEntity; items of
    /// other types are skipped. A null set yields nothing.
    /// </summary>
    private static IEnumerable<T> GetGeometricEntitiesFromNameSet<T>(NamedEntitySetReferencing nameSet)
                                                                    where T : GeometricEntity
    {
      if (nameSet != null)
      {
        foreach (object o in nameSet)
        {
          T entity = o as T;
          if (entity != null)
          {
            // We care only about layout entities and entities having geometry
            if (YieldGeometricEntity(entity))
              yield return entity;
          }
        }
      }
    }

    /// <summary>
    /// Filter shared by all listings. T is the caller's requested type, not the entity's runtime
    /// type, so the same entity can pass for one request and fail for another.
    /// </summary>
    private static bool YieldGeometricEntity<T>(T entity) where T : GeometricEntity
    {
      int intervalCount = 0;

      // We don't want to count when a PointEntity2D is part of a point entity 3D
      // In this case, we make sure the type of entity name is a PointEntity3D.
      // (We have to filter because a PointEntity3D is considered also as a PointEntity2D
      // as default value)
      if (typeof(T) == typeof(PointEntity2d) && entity.GetType() == typeof(PointEntity3d))
      {
        // When 2d points are requested, an entity whose runtime type is exactly PointEntity3d is
        // dropped; PointEntity2d instances and other subclasses still pass.
        return false;
      }

      // Counts intervals only on 2d linears; every other entity keeps a count of 0 and passes that
      // test.
      LinearEntity2d le2d = entity as LinearEntity2d;

      if (le2d != null)
      {
        intervalCount = le2d.IntervalsCount;
      }

      LinearEntity2dInPlanShadow shadow = entity as LinearEntity2dInPlanShadow;

      // Keeps only layout-class entities that are not deleted, have no intervals and are not plan
      // shadows. For example, a layout 2d linear with 2 intervals is rejected.
      if (entity != null &&
              entity.GeometryClass == GeometryClass.Layout &&
              entity.State != State.Deleted &&
              intervalCount == 0 &&
              shadow == null)
        return true;
      return false;
    }
    #endregion
    #endregion
  }
  #endregion
}
