/*
 * Abstract contract for turning a profile element into a profile entity and reporting closed-plan
 * status and section space extent.
 */
namespace Bentley.RalmeNo.GeometryModel
  {
  public abstract class BaseProfileEntityFactory
    {
    public abstract ProfileEntity CreateProfileEntity (Bentley.RalmeNo.LinearGeometry.ProfileElement profileElement);
    public abstract bool IsClosedPlanGeometry { get; }
    public abstract double SectionSpaceExtent { get; }
    } // BaseProfileEntityFactory
  } // Bentley.RalmeNo.GeometryModel
