using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
  /// <summary>
  /// Represents a plan space that has a model and horizontal profile. 
  /// </summary>
  public abstract class LinearAssociatedSpace : TwoDSpace
  {
    #region Private parameters
    /// <summary>
    /// Stored in negated form; HasModel exposes the positive form.
    /// </summary>
    private bool m_hasNoModel = false;
    private bool m_IsNonIndexed = false;
    private IObjectHolder m_linearElementHolder = new ObjectHolder();
    #endregion

    #region Protected methods

    protected LinearAssociatedSpace() { }

    /// <summary>
    /// Default parent chainage element holder.
    /// </summary>
    internal IObjectHolder ParentSpaceHolder { get; set; } = new ObjectHolder();

    /// <summary>
    /// Untyped list. GetAttachedSpaces casts each item to LinearAssociatedSpace, so any other
    /// object stored here makes enumeration throw InvalidCastException.
    /// </summary>
    internal IList AttachedSpaceList { get; set; } = new ArrayList();

    /// <summary>
    /// This constructor always produces a space that has a model and is indexed.
    /// </summary>
    protected LinearAssociatedSpace(LinearEntity2dInPlan linearEntity)
    {
      m_hasNoModel = false;
      m_IsNonIndexed = false;
      m_linearElementHolder.ObjectReference = linearEntity;
    }

    /// <summary>
    /// Linear Associated Space constructor
    /// </summary>
    /// <param name="linearDefinition"></param>
    /// <param name="withModel"></param>
    /// <param name="IsNonIndexed"></param>
    protected LinearAssociatedSpace(LinearEntity2dInPlan linearDefinition, bool withModel, bool IsNonIndexed)
    {
      // withModel is stored negated in m_hasNoModel.
      m_hasNoModel = !withModel;
      m_IsNonIndexed = IsNonIndexed;
      m_linearElementHolder.ObjectReference = linearDefinition;
    }

    #region initializer
    /// <summary>
    /// Implemented by each linearassociated space, to initialize backlinks.
    /// </summary>
    protected abstract void Initialize();
    #endregion
    #endregion

    #region Protected/Internal members

    internal bool HasNoModel
    {
        get
        {
            return m_hasNoModel;
        }
      set
      {
        m_hasNoModel = value;
      }
    }

    internal bool IsNonIndexed
    {
      get
      {
        return m_IsNonIndexed;
      }
      set
      {
        m_IsNonIndexed = value;
      }
    }
    internal IObjectHolder LinearEntityHolder
    {
      get
      {
        return m_linearElementHolder;
      }
      set
      {
        m_linearElementHolder = value;
      }
    }
    #endregion

    #region protected factory members

    /// <summary>
    /// Creates a <see cref="LinearEntity2d"/> using the given <see cref="LinearElement"/> as its linear geometry
    /// </summary>
    /// <param name="linearElement"></param>
    /// <returns></returns>
    protected abstract LinearEntity2d CreateLinearEntity2d(LinearElement linearElement);

    /// <summary>
    /// Creates a <see cref="PointEntity2d"/> using the <c>coordinates</c> specified as its point geometry.
    /// </summary>
    /// <param name="pointElement"></param>
    /// <returns></returns>
    protected abstract PointEntity2d CreatePointEntity2d(DPoint3d pointElement);

    /// <summary>
    /// Creates a <see cref="ConstrainedPointEntity2d"/> using given parameters
    /// </summary>
    /// <param name="tag"></param>
    /// <param name="owner"></param>
    /// <param name="baseElement"></param>
    /// <param name="pointElement"></param>
    /// <param name="useExtendedGeometry"></param>
    /// <returns></returns>
    protected abstract ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseGeometricRule owner,
                                                       LinearEntity2d baseElement,
                                                       DPoint3d pointElement,
                                                       bool useExtendedGeometry);
    /// <summary>
    /// Creates a <see cref="ConstrainedPointEntity2d"/> using the <see cref="LinearPoint"/> supplied.
    /// </summary>
    /// <param name="tag"></param>
    /// <param name="owner"></param>
    /// <param name="baseElement"></param>
    /// <param name="pntOn"></param>
    /// <returns></returns>
    protected abstract ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseGeometricRule owner,
                                                       LinearEntity2d baseElement,
                                                       LinearPoint pntOn);
    #endregion

    #region Public Members

    /// <summary>
    /// Gets a value indicating whether this instance has a model.
    /// </summary>
    /// <value><c>true</c> if this instance has a model; otherwise, <c>false</c>.</value>
    public bool HasModel
    {
        get { return !HasNoModel; }
        internal set { HasNoModel = !value; }
    }

    /// <summary>
    /// Gets the linear geometry that is used to annotate the 2d plan and profile entities.
    /// </summary>
    public LinearEntity2dInPlan LinearDefinition
    {
        get
        {
            // The asserts act only in debug builds. In release builds this returns null when the
            // holder is empty or holds another type.
            LinearEntity2dInPlan result = m_linearElementHolder.ObjectReference as LinearEntity2dInPlan;
            Debug.Assert(result != null);
            return result;
        }
    }

    /// <summary>
    /// Gets the model of which this horizontal profile is a part
    /// </summary>
    public override GeometricModel GeometricModel
    {
        get
        {
            // In release builds an empty holder or a missing GeometricSpace ends in
            // NullReferenceException, not an assert.
            LinearEntity2dInPlan result = m_linearElementHolder.ObjectReference as LinearEntity2dInPlan;
            Debug.Assert(result != null);
            Debug.Assert(result.GeometricSpace != null);
            return result.GeometricSpace.GeometricModel;
        }
    }

    /// <summary>
    /// gets the GeometricSpaceType of LinearAssociatedSpace
    /// </summary>
    public override GeometricSpaceType GeometricSpaceType
    {
        get { return GeometricSpaceType.LinearAssociatedSpace; }
    }

    /// <summary>
    /// Gets the hashed geometry to be annotated
    /// </summary>
    public virtual LinearElement LinearGeometryDefinition
    {
        get
        {
            // Uses the extended geometry, so the annotated range reaches beyond the base interval.
            return LinearDefinition.BaseIntervalExtendedGeometry;
        }
    }

    /// <summary>
    /// Converts a user x coordinate to a world coordinate
    /// </summary>
    /// <param name="sourceCoordinates"></param>
    /// <returns></returns>
    public virtual DPoint3d ConvertToWorld(DPoint3d sourceCoordinates)
    {
        // Source X is a distance along the base geometry at zero offset, and source Y becomes Z.
        // For example, (120, 35) maps to the plan point 120 along, at elevation 35. Distances past
        // the ends take the point on the extension.
        LinearPoint lp = this.LinearDefinition.BaseGeometry.GetPointAtDistanceOffset(sourceCoordinates.X, 0);
        DPoint3d resultPoint = lp.IsOnExtension ? lp.PointOnExtension : lp.Coordinates;
        resultPoint.Z = sourceCoordinates.Y;
        return resultPoint;
    }

    /// <summary>
    /// Converts a world point to a local horizontal profile 2d coordinate
    /// </summary>
    /// <param name="worldCoordinates"></param>
    /// <returns></returns>
    public virtual DPoint3d ConvertFromWorld(DPoint3d worldCoordinates)
    {
        // Without base geometry, the world X and Y are kept unchanged and only Z is dropped.
        if (LinearDefinition?.BaseGeometry == null)
        {
            DPoint3d flatPoint = worldCoordinates;
            flatPoint.Z = 0;
            return flatPoint;
        }
        // Beyond the ends the extension distance is added. For example, DistanceAlong 500 plus 20
        // on the extension gives 520. The result holds X from the distance, the world Z as Y, and
        // Z set to 0.
        LinearPoint projectedPoint = LinearDefinition.BaseGeometry.ProjectPointOnPerpendicular(worldCoordinates);
        double distanceAlong = projectedPoint.DistanceAlong;
        if (projectedPoint.IsOnExtension)
        {
            distanceAlong += projectedPoint.DistanceOnExtension;
        }

        return new DPoint3d(ConvertDistanceAlongToX(distanceAlong), worldCoordinates.Z, 0);
    }

    /// <summary>
    /// Converts the x-coordinate to distance along of the BBC
    /// </summary>
    /// <param name="xCoordinate"></param>
    /// <returns>Distance Along</returns>
    public virtual double ConvertXToDistanceAlong(double xCoordinate)
    {
        // Inverse of the default ConvertDistanceAlongToX, so X is the distance along.
        return xCoordinate;
    }

    /// <summary>
    /// Converts an horizontal distance along to a horizontal profile X coordinate
    /// </summary>
    /// <param name="distanceAlong"></param>
    /// <returns></returns>
    protected virtual double ConvertDistanceAlongToX(double distanceAlong)
    {
        // Identity by default, so X equals the distance along unless a subclass remaps it.
        return distanceAlong;
    }
    #endregion

    #region Internal/Private Members

    /// <summary>
    /// Gets a collection of attached spaces of the specified type. If you need to filter the returned collection, use the params-array-of-types overload.
    /// </summary>
    /// <typeparam name="T">A type representing the type of attached spaces to which to filter. Only <see cref="LinearAssociatedSpace"/>s are valid types</typeparam>
    /// <returns>A collection of objects representing the type of attached spaces found with this object.</returns>
    protected IEnumerable<T> GetAttachedSpaces<T>() where T : LinearAssociatedSpace
    {
      // Runs lazily and yields only items of type T, in list order.
      foreach (LinearAssociatedSpace o in AttachedSpaceList)
      {
        if (o is T)
          yield return (T)o;
      }
    }
    #endregion
  }
}
