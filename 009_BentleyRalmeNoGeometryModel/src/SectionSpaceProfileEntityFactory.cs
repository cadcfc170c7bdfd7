/*
 * Binds a profile entity factory to one SectionSpace given at construction: the public
 * CreateProfileEntity forwards to the abstract overload with that space, and both properties read
 * it on every access.
 */
namespace Bentley.RalmeNo.GeometryModel
  {
  public abstract class SectionSpaceProfileEntityFactory : BaseProfileEntityFactory
    {
    private SectionSpace m_sectionSpace;

    protected abstract ProfileEntity CreateProfileEntity (SectionSpace sectionSpace, Bentley.RalmeNo.LinearGeometry.ProfileElement profileGeometry);

    protected SectionSpaceProfileEntityFactory (SectionSpace sp)
      {
      m_sectionSpace = sp;
      }
    public override ProfileEntity CreateProfileEntity (Bentley.RalmeNo.LinearGeometry.ProfileElement profileGeometry)
      {
      return CreateProfileEntity (m_sectionSpace, profileGeometry);
      }

    public override bool IsClosedPlanGeometry { get { return m_sectionSpace.IsOnClosedPlanGeometry; } }
    public override double SectionSpaceExtent { get { return m_sectionSpace.Extent; } }
    }
  }
