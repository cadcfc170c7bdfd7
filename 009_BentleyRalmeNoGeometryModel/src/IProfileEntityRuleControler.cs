/*
 * The base profile controller contract: Install takes a tracker and the civil model, and a setter
 * takes the long section space together with its profile entity factory.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public interface IProfileEntityRuleControler
    {
        void Install(IObjectTracker objectSpace, CivilModel civilModel);

        void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory);
    }
}
