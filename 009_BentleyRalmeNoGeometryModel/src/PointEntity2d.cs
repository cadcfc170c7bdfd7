/*
 * Point entity for 2D work, made from coordinates through the public Create or empty through the
 * internal one.
 */
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
  {
  public class PointEntity2d : PointEntity
    {
    /// <summary>
    /// Lazily yields, for each Pnt2dRelativeRotationRule referencing the entity, that rule's first
    /// target cast with as; a target that isn't a PointEntity2d yields null, and a rule with no
    /// targets makes First throw.
    /// </summary>
    public static System.Collections.Generic.IEnumerable<PointEntity2d> GetReferencedPointEntity (LinearEntity2dInPlan thisLinearEntity)
      {
      foreach (var relativeRotationRule in thisLinearEntity.GetRuleReferences<Pnt2dRelativeRotationRule> ())
        {
        yield return relativeRotationRule.TargetEntities.First() as PointEntity2d;
        }
      }

    // Creates an indepenent entity
    protected PointEntity2d (Bentley.GeometryNET.DPoint3d coordinates)
      : base (coordinates, 0.0)
      {
      }
    protected PointEntity2d(bool assignNewSyncId)
       : base(assignNewSyncId)
       {
       }

    private PointEntity2d () : base (false) { }

    internal static PointEntity2d Create ()

      {
      return new PointEntity2d ();
      }

    public static PointEntity2d Create(Bentley.GeometryNET.DPoint3d coordinates)
      {
      return new PointEntity2d (coordinates);
      }
    }
  }
