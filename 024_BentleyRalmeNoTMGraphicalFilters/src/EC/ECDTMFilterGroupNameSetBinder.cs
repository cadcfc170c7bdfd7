using Bentley.RalmeNo.GraphicalFiltersModel.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.TMGraphicalFiltersModel.EC
{
  public class ECDTMFilterGroupNameSetBinder
  {
    /// <summary>
    /// The lightweight class.
    /// </summary>
    private static ModelLightweightClass m_class;

    /// <summary>
    /// Returns the <see cref="DTMFilterGroupNameSet"/>'s light weight class.
    /// </summary>
    public static Bentley.ECObjects.Lightweight.LightweightClass Class
    {
      get
      {
        // Built on first access and cached for later calls; the null check has no lock, so
        // concurrent first calls may each create one. Derives from the general filter group name
        // set class.
        if (m_class == null)
          m_class = ModelLightweightClass.Create<DTMFilterGroupNameSet>("DTMFilterGroupNameSet", ECFilterGroupNameSetBinder.Class, () => DTMFilterGroupNameSet.Create());

        return m_class;
      }
    }
  }
}
