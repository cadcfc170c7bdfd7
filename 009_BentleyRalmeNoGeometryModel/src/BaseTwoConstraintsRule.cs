using System;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
  {
  /// <summary>
  ///   Predefined interface for constraining rules using two existing elements
  /// </summary>
  /// 
  public abstract class BaseTwoConstraintsRule : BasePointEntity2dRule
    {
    /// <summary>
    /// Sign of the 2D cross product of the two tangents at the chosen intersection: -1, 0 or +1.
    /// Zero until initialized, or when the tangents were parallel, and then sign matching is turned
    /// off.
    /// </summary>
    private int  m_intersectionProductSign;

    /// <summary>
    ///   Gets the first construction element.
    /// </summary>
    /// 
    protected abstract LinearElement ConstructionElementOne ();

    /// <summary>
    ///   Gets the second construction element.
    /// </summary>
    /// 
    protected abstract LinearElement ConstructionElementTwo ();

    internal BaseTwoConstraintsRule () {}

    /// <summary>
    ///   Initializes a new instance of the <see cref="BaseTwoConstraintsRule"/> class.
    /// </summary>
    /// <param name="targetPointElement">The target point element.</param>
    /// 
    public BaseTwoConstraintsRule (PointEntity2d targetPointElement) : base (targetPointElement)                        {}

    /// <summary>
    ///   Initializes a new instance of the <see cref="BaseTwoConstraintsRule"/> class.
    /// </summary>
    /// <param name="targetPointElement">The target point element.</param>
    /// <param name="targetIsOwned">if set to <c>true</c> [target is owned].</param>
    /// 
    public BaseTwoConstraintsRule (PointEntity2d targetPointElement, bool targetIsOwned) : base (targetPointElement, targetIsOwned) {}

    /// <summary>
    ///   Initializes a new instance of the <see cref="BaseTwoConstraintsRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    /// 
    public BaseTwoConstraintsRule (Model.CivilModel civilModel) : base (civilModel)                                              {}

    /// <summary>
    ///   Initializes a new instance of the <see cref="BaseTwoConstraintsRule"/> class.
    /// </summary>
    /// <param name="civilModel">The civil model.</param>
    /// <param name="targetPointElement">The target point element.</param>
    /// <param name="targetIsOwned">if set to <c>true</c> [target is owned].</param>
    /// 
    public BaseTwoConstraintsRule (Model.CivilModel civilModel, PointEntity2d targetPointElement, bool targetIsOwned): base (civilModel, targetPointElement, targetIsOwned) {}

    /// <summary>
    /// Swapping the two points flips the result, so the sign records which way the elements cross,
    /// not just that they cross.
    /// </summary>
    private int GetCrossProductSign (LinearPoint pointOn1, LinearPoint pointOn2)  
      {
      int crossProductSign = Math.Sign (BCMath.CrossProduct2d (pointOn1.TangentVector.X, pointOn1.TangentVector.Y, pointOn2.TangentVector.X, pointOn2.TangentVector.Y));
      return crossProductSign;
      }

    /// <summary>
    ///   Find the sign of the cross product of the lines at the intersection point on initialization.
    /// </summary>
    /// <param name="nearPoint">Coordinates of a point near the storage intersection point.</param>
    /// <param name="allowExtension">If initial lines do not intersect allow intersection by extension.</param>
    /// 
    public void InitializeCrossProductValue (DPoint3d nearPoint, bool allowExtension)
      {
      LinearElement firstLinearElement = ConstructionElementOne ();
      LinearElement secondLinearElement = ConstructionElementTwo ();

      if ((firstLinearElement != null) && (secondLinearElement != null))
        {
        LinearIntersectionCollection intersectionCollection = firstLinearElement.Intersect (secondLinearElement);

        // Extension is tried only when nothing intersects as given, and never for a zero-length
        // element.
        if (intersectionCollection.Count == 0 && allowExtension && firstLinearElement.Length > 0 && secondLinearElement.Length > 0)
          {
          LinearElement extendedFirstElement = Helpers.ExtendElement (firstLinearElement);
          LinearElement extendedSecondElement = Helpers.ExtendElement (secondLinearElement);

          intersectionCollection = extendedFirstElement.Intersect (extendedSecondElement);
          }

        // With no intersection the stored sign is left as it was, whether that is zero or an
        // earlier value.
        if (intersectionCollection.Count > 0)
          {
          // select the intersection closest to the specified point
          double minDistance = double.MaxValue;
          foreach (LinearIntersection linearIntersection in intersectionCollection)
            {
            DPoint3d intersectionPoint = linearIntersection.PointOn1.Coordinates;
            // Plan (XY) distance, so elevation differences do not affect which intersection is
            // picked. With equal distances the first intersection in the collection wins.
            if (nearPoint.DistanceXY(intersectionPoint) < minDistance)
              {
              // The sign of the intersection nearest the pick is stored, so later evaluations
              // prefer an intersection that crosses the same way.
              m_intersectionProductSign = GetCrossProductSign (linearIntersection.PointOn1, linearIntersection.PointOn2);
              minDistance = nearPoint.DistanceXY(intersectionPoint);
              }
            }
          }
        }
      }

    /// <summary>Gets an intersection point from an collection of intersections.</summary>
    /// <param name="intersectionCollection">An intersection collection.</param>
    /// <returns>An undefined point if there are no intersections in the collection.</returns>
    protected DPoint3d CrossProductFromIntersection (LinearIntersectionCollection intersectionCollection)
      {
      // With no target entity the near point stays undefined.
      DPoint3d startingTargetPoint = Helper.UndefinedPoint;

      if (null != TargetPointEntity2d)
        {
        startingTargetPoint = TargetPointEntity2d.Coordinates;
        }

      DPoint3d crossProductIntersectionPoint = CrossProductFromIntersection (intersectionCollection, startingTargetPoint);

      return crossProductIntersectionPoint;
      }

    /// <summary>Gets an intersection point from an collection of intersections.</summary>
    /// <param name="intersectionCollection">An intersection collection.</param>
    /// <param name="nearPoint">Used to find an intersection near a point.</param>
    /// <returns>An undefined point if there are no intersections in the collection.</returns>
    protected DPoint3d CrossProductFromIntersection (LinearIntersectionCollection intersectionCollection, DPoint3d nearPoint)
      {
      DPoint3d minDistancetoNearPoint        = Helper.UndefinedPoint;
      DPoint3d minDistancetoNearPointPerSign = Helper.UndefinedPoint;
      double minDistancePerSign = double.MaxValue;
      double minDistance = double.MaxValue;
      // Makes the first intersection the fallback even when no distance compares below MaxValue.
      bool minDistanceNotSet = true;

      if (intersectionCollection.Count > 0)
        {
        // select the intersection closest to the specified point
        foreach (LinearIntersection linearIntersection in intersectionCollection)
          {
          // 3D distance, unlike the XY distance used when the sign was initialized.
          double distanceToNearPoint = linearIntersection.PointOn1.Coordinates.Distance (nearPoint);
          if (minDistanceNotSet || distanceToNearPoint < minDistance)
            {
            minDistancetoNearPoint = linearIntersection.PointOn1.Coordinates;
            minDistance = distanceToNearPoint;
            minDistanceNotSet = false;
            }

          // A stored sign of zero skips this branch, and the plain nearest intersection is
          // returned.
          if (m_intersectionProductSign != 0 && m_intersectionProductSign == GetCrossProductSign (linearIntersection.PointOn1, linearIntersection.PointOn2))
            {
            if (distanceToNearPoint < minDistancePerSign)
            {
              minDistancetoNearPointPerSign = linearIntersection.PointOn1.Coordinates;
              minDistancePerSign = distanceToNearPoint;
            }
          }
          }
        }

      // Prefers the nearest intersection with the stored sign, then the nearest of any sign.
      // Undefined only when the collection is empty.
      return !Helper.IsPointUndefined (minDistancetoNearPointPerSign) ? minDistancetoNearPointPerSign : minDistancetoNearPoint;
      }

    /// <summary>Gets or sets the intersection product sign.</summary>
    /// <value>The intersection product sign.</value>
    ///
    public int IntersectionProductSign
      {
      get { return m_intersectionProductSign; }
      // Setting this directly skips InitializeCrossProductValue. Zero turns off sign matching.
      set { m_intersectionProductSign = value; }
      }

    /// <summary>
    /// update the constrainedPoint location based on a distance along
    /// </summary>
    /// <param name="ConstrainedPointTag"></param>
    /// <param name="distanceAlong"></param>
    protected void UpdateConstrainedPoint (int ConstrainedPointTag, double distanceAlong)
      {
      UpdateConstrainedPointByTag (ConstrainedPointTag, distanceAlong);
      }

    /// <summary>
    ///   Evaluate the target position
    /// </summary>
    /// <param name="objectSpace">The object space.</param>
    /// 
    protected override void EvaluateTarget (Objects.IObjectTracker objectSpace)
      {
      base.EvaluateTarget (objectSpace);
      }
    }
  }
