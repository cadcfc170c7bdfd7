/*
 * Reads design standards from rules and adds them from a library. Horizontal and vertical variants
 * each have a getter that reads from a rule and a method that adds from a library. The target
 * model comes from a get-or-create call on an object space.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;

    public interface IRegisteredDesignStandardsAccessor
    {
        DataSetModel GetDesignStandardsModelAndCreateIfDontExist(IObjectSpace objectSpace);

        bool IsBaseDesignStandardToLinElemRule(IRule iRule);

        INamedEntity GetDesignStandardFromRule(IRule iRule);

        /// <summary>
        /// Takes two trackers, one for the target and one for the library, plus the target design
        /// standards model and the standard to add; the vertical variant below has the same shape.
        /// </summary>
        INamedEntity AddDesignStandardFromLibrary(IObjectTracker targetObjectSpace,
                                                  DataSetModel targetDesignStandardsModel,
                                                  IObjectTracker libraryObjectSpace,
                                                  INamedEntity designStandard);

        INamedEntity GetVerticalDesignStandardFromRule(IRule iRule);

        INamedEntity AddVerticalDesignStandardFromLibrary(IObjectTracker targetObjectSpace,
                                                  DataSetModel targetDesignStandardsModel,
                                                  IObjectTracker libraryObjectSpace,
                                                  INamedEntity verticalDesignStandard);
    }
}
