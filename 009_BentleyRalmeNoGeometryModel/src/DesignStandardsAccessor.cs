/*
 * Gives geometry-model code access to design-standard operations that are supplied from outside
 * through an IRegisteredDesignStandardsAccessor. A host calls RegisterAccessor to store the
 * implementation on the lazily created single instance. Each internal static helper then reads it
 * back and forwards its arguments unchanged. Until something is registered, or after null is
 * registered, the helpers return null or false instead of throwing, so callers must handle those
 * results.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class DesignStandardsAccessor
        {
        /// <summary>
        /// The private constructor means the only instance is the one Instance creates on first
        /// read.
        /// </summary>
        private DesignStandardsAccessor()
            {
            }

        private static DesignStandardsAccessor s_designStandardsAccessor = null;

        /// <summary>
        /// Created on first access and kept afterwards; RegisterAccessor also goes through it, so
        /// registering before any other call works.
        /// </summary>
        public static DesignStandardsAccessor Instance
            {
            get
                {
                if (s_designStandardsAccessor == null)
                    {
                    s_designStandardsAccessor = new DesignStandardsAccessor();
                    }
                return s_designStandardsAccessor;
                }
            }

        private IRegisteredDesignStandardsAccessor s_RegisteredDesignStandardsAccessor = null;
        /// <summary>
        /// A later call replaces the earlier accessor; passing null switches every helper back to
        /// its null or false fallback.
        /// </summary>
        public static void RegisterAccessor(IRegisteredDesignStandardsAccessor accessor)
            {
            DesignStandardsAccessor.Instance.s_RegisteredDesignStandardsAccessor = accessor;
            }

        private IRegisteredDesignStandardsAccessor RegisteredAccessor
            {
            get
                {
                return s_RegisteredDesignStandardsAccessor;
                }
            }

       
        /// <summary>
        /// Returns null both when no accessor is registered and when the registered one returns
        /// null, so a null result does not tell the two apart.
        /// </summary>
        internal static DataSetModel GetDesignStandardsModelAndCreateIfDontExist(IObjectSpace objectSpace)
            {
            if (DesignStandardsAccessor.Instance.RegisteredAccessor == null)
                {
                return null;
                }
            return DesignStandardsAccessor.Instance.RegisteredAccessor.GetDesignStandardsModelAndCreateIfDontExist(objectSpace);
            }

        /// <summary>
        /// False means either that no accessor is registered or that the registered accessor
        /// rejected the rule.
        /// </summary>
        internal static bool IsBaseDesignStandardToLinElemRule(IRule iRule)
            {
            if (DesignStandardsAccessor.Instance.RegisteredAccessor == null)
                {
                return false;
                }
            return DesignStandardsAccessor.Instance.RegisteredAccessor.IsBaseDesignStandardToLinElemRule(iRule);
            }

        internal static INamedEntity GetDesignStandardFromRule(IRule iRule)
            {
            if (DesignStandardsAccessor.Instance.RegisteredAccessor == null)
                {
                return null;
                }
            return DesignStandardsAccessor.Instance.RegisteredAccessor.GetDesignStandardFromRule(iRule);
            }

        /// <summary>
        /// Does no copying itself: both object spaces, the target model and the standard go to the
        /// registered accessor, and null comes back when none is registered.
        /// </summary>
        internal static INamedEntity AddDesignStandardFromLibrary(IObjectTracker targetObjectSpace, DataSetModel targetDesignStandardsModel, IObjectTracker libraryObjectSpace, INamedEntity designStandard)
            {
            if (DesignStandardsAccessor.Instance.RegisteredAccessor == null)
                {
                return null;
                }
            return DesignStandardsAccessor.Instance.RegisteredAccessor.AddDesignStandardFromLibrary(targetObjectSpace, targetDesignStandardsModel, libraryObjectSpace, designStandard);
            }

        internal static INamedEntity GetVerticalDesignStandardFromRule(IRule iRule)
            {
            if (DesignStandardsAccessor.Instance.RegisteredAccessor == null)
                {
                return null;
                }
            return DesignStandardsAccessor.Instance.RegisteredAccessor.GetVerticalDesignStandardFromRule(iRule);
            }

        /// <summary>
        /// Same forwarding pattern as AddDesignStandardFromLibrary, applied to the vertical
        /// standard.
        /// </summary>
        internal static INamedEntity AddVerticalDesignStandardFromLibrary(IObjectTracker targetObjectSpace, DataSetModel targetDesignStandardsModel, IObjectTracker libraryObjectSpace, INamedEntity verticalDesignStandard)
            {
            if (DesignStandardsAccessor.Instance.RegisteredAccessor == null)
                {
                return null;
                }
            return DesignStandardsAccessor.Instance.RegisteredAccessor.AddVerticalDesignStandardFromLibrary(targetObjectSpace, targetDesignStandardsModel, libraryObjectSpace, verticalDesignStandard);
            }
        }
    }
