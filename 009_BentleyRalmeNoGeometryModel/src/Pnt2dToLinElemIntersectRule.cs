/*
 * Keeps a 2D point at the intersection of two linear entities. Each constructor records the two
 * references, a near point or a near-point option, and the extension flag, then either builds a
 * new target from a factory with CreateGeometry or updates a supplied target with UpdateGeometry.
 * ConstructTarget gets the working geometry from ConstructionElementOne and ConstructionElementTwo
 * and intersects it. It optionally extends both elements when nothing is found, falls back to a
 * projected point, and uses the near point to choose among several hits. m_nearPoint is shared
 * state: most branches of ConstructTarget overwrite it with their result, so it steers the next
 * evaluation.
 */
using System;
using System.Linq;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.ECSystem.Logging;
using Bentley.Logging;


namespace Bentley.RalmeNo.GeometryModel
  {
  /// <summary>
  /// Also implements ISnapMode, so the constraint reports itself as an intersection snap between
  /// its two references.
  /// </summary>
  public class Pnt2dToLinElemIntersectRule : BaseTwoConstraintsRule, ISnapMode
    {
    /// <summary>
    /// Chooses what steers the single-intersection case: BeginPoint and EndPoint move the near
    /// point to geom1's ends, while Provided and MidPoint leave it alone.
    /// </summary>
    public enum IntersectionNearPointOption { Provided, BeginPoint, EndPoint, MidPoint }

    /// <summary>
    /// Point used to choose among several intersections; ConstructTarget replaces it with its
    /// result in most branches.
    /// </summary>
    private DPoint3d m_nearPoint;

    /// <summary>
    /// When true, ConstructTarget extends both elements and intersects again if the raw geometries
    /// don't meet.
    /// </summary>
    bool m_allowExtension = false;

    private enum ReferenceTag : int
      {
      ReferencedLinearElement1 = 0, ReferencedLinearElement2 = 1
      }

    private ILogger m_logger;
    /// <summary>
    /// Defaults to Provided, so constructors that take an explicit near point keep that point in
    /// the one-intersection case.
    /// </summary>
    private OptionEntry<IntersectionNearPointOption> m_nearPointOption = new OptionEntry<IntersectionNearPointOption>(IntersectionNearPointOption.Provided);

    /// <summary>
    /// Optional tags that select a sub-geometry of each 2D reference; null means the whole extended
    /// base geometry is used.
    /// </summary>
    GeometryTag m_referenceTag1 = null;
    GeometryTag m_referenceTag2 = null;



    protected Pnt2dToLinElemIntersectRule()
       {
       }
    internal static Pnt2dToLinElemIntersectRule Create()
       { return new Pnt2dToLinElemIntersectRule(); }

    /// <summary>
    /// Factory overloads call CreateGeometry to make a new target; overloads that take a target
    /// pass it and holdTarget to the base and call UpdateGeometry instead.
    /// </summary>
    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, DPoint3d nearPoint, IPointEntity2dFactory factory)
       : base (civilModel)
       {

       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
       m_nearPoint = nearPoint;
       InitializeCrossProductValue(nearPoint, m_allowExtension);
       CreateGeometry(factory);
       }

    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, DPoint3d nearPoint, PointEntity2d target, bool holdTarget)
       : base(civilModel, target, holdTarget)
       {

       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
       m_nearPoint = nearPoint;
       InitializeCrossProductValue(nearPoint, m_allowExtension);
       UpdateGeometry();
       }
    /// <summary>
    /// Option-based overloads take no near point, so m_nearPoint is not set from an argument before
    /// geometry is built.
    /// </summary>
    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, OptionEntry<IntersectionNearPointOption> nearPointOption, IPointEntity2dFactory factory)
       : base(civilModel)
       {
       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
       m_nearPointOption = nearPointOption;
       CreateGeometry(factory);
       InitializeCrossProductValue(m_nearPoint, m_allowExtension);
       }

    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, OptionEntry<IntersectionNearPointOption> nearPointOption, PointEntity2d target, bool holdTarget)
       : base(civilModel, target, holdTarget)
       {
       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
       AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
       m_nearPointOption = nearPointOption;
       UpdateGeometry();
       InitializeCrossProductValue(m_nearPoint, m_allowExtension);

       }

    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, DPoint3d nearPoint, bool allowExtension, IPointEntity2dFactory factory)
        : base(civilModel)
      {

      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
      m_nearPoint = nearPoint;
      m_allowExtension = allowExtension;
      InitializeCrossProductValue(nearPoint, m_allowExtension);
      CreateGeometry(factory);
      }
    /// <summary>
    /// This is the only constructor that sets the geometry tags, so tagged sub-geometries are
    /// intersected only for rules built here or whose tags are set later through the internal
    /// properties.
    /// </summary>
    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, GeometryTag referenceTag1, LinearEntity referenceLinElem2, GeometryTag referenceTag2, DPoint3d nearPoint, bool allowExtension, PointEntity2d target, bool holdTarget)
        : base (civilModel, target, holdTarget)
      {
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
      m_referenceTag1 = referenceTag1;
      m_referenceTag2 = referenceTag2;
      m_nearPoint = nearPoint;
      m_allowExtension = allowExtension;
      InitializeCrossProductValue(nearPoint, m_allowExtension);
      UpdateGeometry();

      }

    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, OptionEntry<IntersectionNearPointOption> nearPointOption, bool allowExtension, IPointEntity2dFactory factory) :
      base(civilModel)
      {
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
      m_nearPointOption = nearPointOption;
      m_allowExtension = allowExtension;
      CreateGeometry(factory);
      InitializeCrossProductValue(m_nearPoint, m_allowExtension);
      }

    public Pnt2dToLinElemIntersectRule(CivilModel civilModel, LinearEntity referenceLinElem1, LinearEntity referenceLinElem2, OptionEntry<IntersectionNearPointOption> nearPointOption, bool allowExtension, PointEntity2d target, bool holdTarget)
      : base(civilModel, target, holdTarget)
      {
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement1, referenceLinElem1);
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement2, referenceLinElem2);
      m_nearPointOption = nearPointOption;
      m_allowExtension = allowExtension;
      InitializeCrossProductValue(m_nearPoint, m_allowExtension);
      UpdateGeometry();
      }

    public LinearEntity ReferenceLinearElement1 { get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedLinearElement1); } }

    internal GeometryTag ReferenceTag1 { get { return m_referenceTag1; } set { m_referenceTag1 = value; } }

    public LinearEntity ReferenceLinearElement2 { get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedLinearElement2); } }

    internal GeometryTag ReferenceTag2 { get { return m_referenceTag2; } set { m_referenceTag2 = value; } }

    public bool AllowExtension { get { return m_allowExtension; } set { m_allowExtension = value; } }

    public OptionEntry<IntersectionNearPointOption> NearPointOption { get { return m_nearPointOption; } set { m_nearPointOption = value; } }

    public DPoint3d NearPoint { get { return m_nearPoint; } set { m_nearPoint = value; } }


    /// <summary>
    /// Creates the logger on first use, named after the runtime type, and reuses it afterwards.
    /// </summary>
    private ILogger Log
      {
      get
        {
        if (null == m_logger)
          {
          m_logger = LoggerManager.CreateLogger(GetType().ToString());
          }
        return m_logger;
        }
      }

    /// <summary>
    /// MainElement and AuxiliaryElement are aliases for the first and second references.
    /// </summary>
    public LinearEntity MainElement { get { return ReferenceLinearElement1; } }

    public LinearEntity AuxiliaryElement { get { return ReferenceLinearElement2; } }


    /// <summary>
    /// Returns -1, 0 or 1 from the 2D cross product of the two tangent vectors; 0 means the
    /// tangents are parallel.
    /// </summary>
    private int GetCrossProductSign(LinearPoint pointOn1, LinearPoint pointOn2)
      {
      return Math.Sign(BCMath.CrossProduct2d(pointOn1.TangentVector.X, pointOn1.TangentVector.Y, pointOn2.TangentVector.X, pointOn2.TangentVector.Y));
      }

    protected override DPoint3d ConstructTarget()
      {
      // Starts from a copy of the near point, which is the result when no better point is found.
      DPoint3d targetPnt = new DPoint3d(m_nearPoint.X, m_nearPoint.Y, m_nearPoint.Z );
      // If either reference isn't Valid, the undefined point is returned and m_nearPoint is left
      // untouched.
      if (ReferenceLinearElement1.State != State.Valid || ReferenceLinearElement2.State != State.Valid)
      {
        return Geometry.Helper.UndefinedPoint;
      }

      LinearElement geom1 = ConstructionElementOne();
      LinearElement geom2 = ConstructionElementTwo();

      // Intersection runs on the construction geometries rather than directly on the references,
      // so geometry tags and extended 2D geometry apply here.
      LinearIntersectionCollection intersection = geom1.Intersect(geom2);
      if (intersection.Count == 0 && m_allowExtension)
        {
        // If the geometries don't intersect and AllowExtension is true, we will extend both
        if (geom1.Length > 0.0 && geom2.Length > 0.0)
          {
          // The extended elements may still miss each other; the empty result then falls through
          // to the projection fallback below.
          LinearElement extendedGeom1 = Helpers.ExtendElement(geom1);
          LinearElement extendedGeom2 = Helpers.ExtendElement(geom2);
          intersection = extendedGeom1.Intersect(extendedGeom2);
          }
        else 
          {
          // can't extend a null geometries
          // return the current target point to avoid reset via back-up
          return targetPnt;
          }
        }

      if (intersection.Count == 0)
        {
        // Fallback for geometries that don't meet: if the best projected point is undefined, the
        // copy of the near point is kept. For example, with near point (5,5) and no defined
        // projection, the result and the new m_nearPoint are both (5,5).
        DPoint3d intPnt = Helpers.BestProjectedIntersectionPoint(geom1, geom2);

        if (!Geometry.Helper.IsPointUndefined(intPnt))
          {
          targetPnt = intPnt;
          }
        }
      else if (intersection.Count == 1)
        {
        // With only one intersection point we still need to check what nearPonit 
        // option was requested and change it accordingly since the 
        // CrossProductFromIntersection function will always return 
        // and intersection point at some place above. The option is important 
        // for bierarchy constraints, as they need to know the geometry
        // and orientation of consecutive Linear Entities.
        DPoint3d nearPnt = new DPoint3d(0.0, 0.0, 0.0);
        // BeginPoint uses geom1's start point as the new near point and EndPoint its end point;
        // Provided and MidPoint skip both branches.
        if (m_nearPointOption.Value == Pnt2dToLinElemIntersectRule.IntersectionNearPointOption.BeginPoint)
          {
          nearPnt = geom1.StartPoint.Coordinates;
          m_nearPoint = nearPnt;
          }
        else if (m_nearPointOption.Value == Pnt2dToLinElemIntersectRule.IntersectionNearPointOption.EndPoint)
          {
          nearPnt = geom1.EndPoint.Coordinates;
          m_nearPoint = nearPnt;
          }

        // Returns the hit's point on geom1 directly, so unlike the other branches, m_nearPoint is
        // not set to the result here.
        return intersection.Item(0).PointOn1.Coordinates;

        }
      else if (intersection.Count > 1)
        {
        // With several hits, the current near point is passed to CrossProductFromIntersection to
        // pick one of them.
        targetPnt = CrossProductFromIntersection(intersection, m_nearPoint);
        }

      // Stores the result, including an unchanged fallback, as the near point the next evaluation
      // starts from.
      m_nearPoint = targetPnt;
      return targetPnt;
      }

    /// <summary>
    /// Prefers the tagged sub-geometry when a tag is set and resolves to a non-null element, and
    /// otherwise the 2D reference's base-interval extended geometry; references that aren't
    /// LinearEntity2d use PlanGeometry.
    /// </summary>
    protected override LinearElement ConstructionElementOne()
    {
      LinearEntity2d ref1 = ReferenceLinearElement1 as LinearEntity2d;
      if (ref1 != null)
      {
        if (m_referenceTag1 != null)
        {
          LinearElement element = ref1.GetGeometry(m_referenceTag1);
          if (element != null)
          {
            return element;
          }
        }
        // Use extended geometry for 2d elements
        return ref1.BaseIntervalExtendedGeometry;
      }

      return ReferenceLinearElement1.PlanGeometry;
    }
    /// <summary>
    /// Mirrors ConstructionElementOne for the second reference and m_referenceTag2.
    /// </summary>
    protected override LinearElement ConstructionElementTwo()
    {
      LinearEntity2d ref2 = ReferenceLinearElement2 as LinearEntity2d;
      if (ref2 != null)
      {
        if (m_referenceTag2 != null)
        {
          LinearElement element = ref2.GetGeometry(m_referenceTag2);
          if (element != null)
          {
            return element;
          }
        }
        // Use extended geometry for 2d elements
        return ref2.BaseIntervalExtendedGeometry;
      }

      return ReferenceLinearElement2.PlanGeometry;
    }
    /// <summary>
    /// Fixed snap kind: this rule always reports an intersection snap.
    /// </summary>
    SnapPositionType ISnapMode.SnapMode
      {
      get { return SnapPositionType.Intersection; }
      }

    GeometricEntity ISnapMode.Reference1
      {
      get { return ReferenceLinearElement1; }
      }

    GeometricEntity ISnapMode.Reference2
      {
      get { return ReferenceLinearElement2; }
      }

    /// <summary>
    /// Base checks run first; then each missing reference is logged on its own.
    /// </summary>
    protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
      {
      base.CheckIntegrity (report);
      if (MainElement == null)
        {
        report.AddLog (true, this, " : Missing MainElement.");
        }
      if (AuxiliaryElement == null)
        {
        report.AddLog (true, this, " : Missing AuxiliaryElement.");
        }
      }

    }
  } // Bentley.RalmeNo.GeometryModel
