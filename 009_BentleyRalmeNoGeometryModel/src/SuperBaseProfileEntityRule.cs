using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
  /// <summary>
  /// A base profile entity rule.
  /// </summary>
    public abstract class SuperBaseProfileEntityRule : BaseLinearEntity2dRule
    {
    #region Abstract Methods

    /// <summary>
    /// Evaluates the profile target.
    /// </summary>
    /// <param name="objectSpace">The object space.</param>
    /// <returns>A Profile Element.</returns>
    protected abstract ProfileElement EvaluateProfileTarget (IObjectTracker objectSpace);

    #endregion
    #region Constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="SuperBaseProfileEntityRule"/> class.
    /// *NOTE - For inner class use*
    /// </summary>
    protected internal SuperBaseProfileEntityRule ()
    { }

    #region Object based constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="SuperBaseProfileEntityRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    /// <param name="targetProfileEntity">The target ProfileEntity.</param>
    public SuperBaseProfileEntityRule (CivilModel civilModel, ProfileEntity targetProfileEntity)
      : base (civilModel, targetProfileEntity)
    {
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="SuperBaseProfileEntityRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    /// <param name="targetProfileEntity">The target ProfileEntity.</param>
    /// <param name="targetIsOwned">if set to <c>true</c> [target is owned].</param>
    public SuperBaseProfileEntityRule (CivilModel civilModel, ProfileEntity targetProfileEntity, bool targetIsOwned)
      : base (civilModel, targetProfileEntity, targetIsOwned)
    { }

    /// <summary>
    /// Initializes a new instance of the <see cref="SuperBaseProfileEntityRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    public SuperBaseProfileEntityRule (CivilModel civilModel) : base (civilModel)
    { }

    #endregion

    #endregion
    #region Public Properties
    /// <summary>
    /// Gets the target ProfileEntity.
    /// </summary>
    /// <value>The target ProfileEntity.</value>
    public ProfileEntity TargetProfileEntity { get { return this.TargetLinearEntity as ProfileEntity; } }
    #endregion
    #region Public Methods
    /// <summary>
    /// Null when there is no target profile entity, so callers must check it before reading its
    /// extent or closed-geometry flag.
    /// </summary>
    protected SectionSpace SectionSpace
    {
      get { return (this.TargetProfileEntity !=null ? this.TargetProfileEntity.SectionSpace: null); }
    }
    /// <summary>
    /// Sets the geometry.
    /// </summary>
    /// <param name="geometry">The geometry.</param>
    internal void SetTargetGeometry(ProfileElement geometry)
    {
      // Without a target entity there is nothing to mark, so neither state nor geometry is
      // changed.
      if (this.TargetEntity == null)
        return;

      // A null construction result marks the entity Invalid but leaves its existing geometry in
      // place.
      if(geometry == null)
      {
        this.TargetProfileEntity.State = Bentley.RalmeNo.GeometryModel.State.Invalid;
        return;
      }

      // Geometry is assigned only when the entity has none or holds geometry that differs from the
      // new one.
      this.TargetProfileEntity.State = Bentley.RalmeNo.GeometryModel.State.Valid;
      if (null == this.TargetProfileEntity.BaseGeometry)
          this.TargetProfileEntity.AssignGeometry (geometry);

      if (!this.TargetProfileEntity.BaseGeometry.Equals (geometry))
        this.TargetProfileEntity.AssignGeometry (geometry);
    }

    /// <summary>
    /// Hook run before construction; the base version does nothing.
    /// </summary>
    protected virtual void PreEvaluateTarget (IObjectTracker objectSpace)
    { }

    /// <summary>
    /// Hook given the same geometry just applied to the target, which may be null.
    /// </summary>
    protected virtual void PostEvaluateTarget (ProfileElement geometry)
    {}

    /// <summary>
    /// Evaluates the target.
    /// </summary>
    /// <param name="objectSpace">The object space.</param>
    protected sealed override void EvaluateTarget (IObjectTracker objectSpace)
    {
      // The order is pre hook, construct, apply to the target, post hook, then persist, so the
      // tracker stores the state left after the post hook.
      PreEvaluateTarget (objectSpace);
      ProfileElement geometry = EvaluateProfileTarget (objectSpace);

      //Set the value of the Geometry to the target
      SetTargetGeometry (geometry);
      PostEvaluateTarget (geometry);

      //Finally do store the change in place
      if (null != objectSpace)
      {
      // With no tracker the target is still updated in memory but nothing is persisted.
      objectSpace.PersistChanges (this);
      }
    }
    #endregion
    }
}
