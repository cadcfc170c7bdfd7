using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
/// <summary>
/// A base profile entity rule.
/// </summary>
    public abstract class BaseProfileEntityRule : SuperBaseProfileEntityRule
    {
    #region Abstract methods
    /// <summary>
    /// Constructs the target geometry.
    /// </summary>
    /// <param name="closedPlanGeometry">if set to <c>true</c> the profile lies on closed plan geometry.</param>
    /// <param name="profileSpaceRange">The extent of the profile space.</param>
    /// <returns>A ProfileElement.</returns>
    protected abstract ProfileElement ConstructTarget (bool closedPlanGeometry, double profileSpaceRange);

    /// <summary>
    /// Builds the target from a template entity; the template must not be null because its
    /// SectionSpace is read before any check.
    /// </summary>
    protected void CreateGeometry(ProfileEntity templateElement, bool owned )
    {
      SectionSpace profileSpace = templateElement.SectionSpace;
      ProfileElement geometry = ConstructTarget (profileSpace.IsOnClosedPlanGeometry, profileSpace.Extent);

      // The new target is a shallow copy of the template that carries the constructed geometry.
      SetTargetEntity(this.CreateProfileEntity (geometry, templateElement), owned);
      if (this.WantToOverrideGeommetryClass)
          this.TargetLinearEntity.GeometryClass = this.GeometryClass;
    }

    /// <summary>
    /// A null geometry is replaced by a placeholder line between two default points, and the copy
    /// is marked UnDefined rather than Invalid.
    /// </summary>
    private ProfileEntity CreateProfileEntity(ProfileElement geometry, ProfileEntity templateElement)
    {
        if (templateElement == null)
            throw new ArgumentNullException("templateElement");

        ProfileEntity ret = templateElement.ShallowCopy() as ProfileEntity;
        if (geometry == null)
        {
            ProfileElement pl = new ProfileLine(new DPoint3d(), new DPoint3d());
            ret.AssignGeometry(pl);
            ret.State = Bentley.RalmeNo.GeometryModel.State.UnDefined;
        }
        else
            ret.AssignGeometry(geometry);
        return ret;
    }

    /// <summary>
    /// On the factory path, a null or zero-length result is replaced by a placeholder entity.
    /// </summary>
    protected void CreateGeometry(BaseProfileEntityFactory factory, bool owned = false)
    {
        if (factory == null)
            throw new ArgumentNullException("factory");
        ProfileElement constructedGeom = ConstructTarget(factory.IsClosedPlanGeometry, factory.SectionSpaceExtent);

        if ((constructedGeom == null) || ((constructedGeom != null) && (constructedGeom.Length == 0.0)))
        {
            // The placeholder runs 100 units along x from the origin, so the entity has a non-zero
            // length while it is UnDefined.
            ProfileElement geometry = new ProfileLine(new DPoint3d(0.0, 0.0, 0.0), new DPoint3d(100.0, 0.0, 0.0));

            ProfileEntity element = null;
            element = factory.CreateProfileEntity(geometry);
            element.State = Bentley.RalmeNo.GeometryModel.State.UnDefined;

            // Both factory branches always apply this rule's GeometryClass, whereas the template
            // path does so only when WantToOverrideGeommetryClass is set.
            element.GeometryClass = this.GeometryClass;
            SetTargetEntity(element, owned);
        }
        else
        {
            ProfileEntity element = null;
            element = factory.CreateProfileEntity(constructedGeom);
            element.GeometryClass = this.GeometryClass;
            SetTargetEntity(element, owned);
        }
    }

    /// <summary>
    /// Rebuilds the existing target's geometry without persisting it; nothing changes when there is
    /// no section space.
    /// </summary>
    protected void UpdateGeometry()
    {
      SectionSpace profileSpace = this.SectionSpace;
      if (profileSpace == null)
      return;
      ProfileElement newElement = ConstructTarget (profileSpace.IsOnClosedPlanGeometry, profileSpace.Extent);
      SetTargetGeometry (newElement);
    }

    #endregion

    #region Constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="BaseProfileEntityRule"/> class.
    /// *NOTE - For inner class use*
    /// </summary>
    protected internal BaseProfileEntityRule ()
    { }

    #region Object based constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="BaseProfileEntityRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    /// <param name="targetProfileEntity">The target ProfileEntity.</param>
    public BaseProfileEntityRule (CivilModel civilModel, ProfileEntity targetProfileEntity)
      : base (civilModel, targetProfileEntity)
    {
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="BaseProfileEntityRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    /// <param name="targetProfileEntity">The target ProfileEntity.</param>
    /// <param name="targetIsOwned">if set to <c>true</c> [target is owned].</param>
    public BaseProfileEntityRule (CivilModel civilModel, ProfileEntity targetProfileEntity, bool targetIsOwned)
      : base (civilModel, targetProfileEntity, targetIsOwned)
    { }

    /// <summary>
    /// Initializes a new instance of the <see cref="BaseProfileEntityRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    public BaseProfileEntityRule (CivilModel civilModel) : base (civilModel)
    { }

    #endregion

    #endregion

    /// <summary>
    /// Derived rules supply only ConstructTarget. A missing section space returns null, and
    /// SetTargetGeometry then marks the target Invalid.
    /// </summary>
    protected sealed override ProfileElement EvaluateProfileTarget (IObjectTracker objectSpace)
    {
        SectionSpace profileSpace = this.SectionSpace;
        if (profileSpace == null)
            return null;

        ProfileElement value = ConstructTarget (profileSpace.IsOnClosedPlanGeometry, profileSpace.Extent);
        return value;
    }
    }
}
