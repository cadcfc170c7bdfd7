/*
 * Binds the concrete LineToElementRule to the lightweight EC layer as a subclass of the back
 * element rule class. It adds two option properties: the back transition definition method and the
 * solution selection. One option type and one pair of static delegates serve both, choosing the
 * rule member from the PropertyIndex stored with each property. Values travel as OptionEntryHandle
 * objects: reads return the handle of the rule's entry, and writes wrap the handle in a new typed
 * OptionEntry and assign it.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="LineToElementRule"/> to ECClass implementation.
    /// </summary>
    public class ECLineToElementRuleBinder
    {
        private const string CLASS_LineToElementRule = "LineToElementRule";

        /////////////////////////////////////////////////////////////////////////////////////
        // LineToElementRule Properties
        /////////////////////////////////////////////////////////////////////////////////////
        private enum PropertyIndex
        {
            /// <summary>
            /// SolutionSelection gets 2 implicitly, and both values are matched in each delegate's
            /// switch.
            /// </summary>
            BackTransitionDefinitionMethod = 1,
            SolutionSelection,
        }

        private const string PROP_LineToElementRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        private const string PROP_LineToElementRule_SolutionSelection = "SolutionSelection";

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// The ECClass Binder that defines the Element Rule class.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Reading ECBackElementRuleBinder.Class first makes the parent class exist
                    // before this one derives from it. LineToElementRule.Create is given as the
                    // factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<LineToElementRule>(CLASS_LineToElementRule, ECBackElementRuleBinder.Class, LineToElementRule.Create);

                    LightweightOptionType.ValueDelegate optValueDelegate = new LightweightOptionType.ValueDelegate(GetOptionDelegate);
                    LightweightOptionType.SetDelegate optSetDelegate = new LightweightOptionType.SetDelegate(SetOptionDelegate);
                    LightweightOptionType optType = new LightweightOptionType(optValueDelegate, optSetDelegate);
                    LightweightProperty distLOptProp = new LightweightProperty(PROP_LineToElementRule_BackTransitionDefinitionMethod, optType, PropertyIndex.BackTransitionDefinitionMethod);
                    m_class.Add(distLOptProp);

                    // The EC property is named SolutionSelection but is backed by the rule member
                    // SolutionSelect, whose entry type is LineToElementRule.SolutionSelection.
                    distLOptProp = new LightweightProperty(PROP_LineToElementRule_SolutionSelection, optType, PropertyIndex.SolutionSelection);
                    m_class.Add(distLOptProp);
                }
                return m_class;
            }
        }

        public static void GetOptionDelegate(out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                // Each case copies the rule's entry into a local and returns just its handle. The
                // enum type parameter differs per case: TransitionDefinitionMethod here and
                // LineToElementRule.SolutionSelection below.
                case PropertyIndex.BackTransitionDefinitionMethod:
                    {
                        Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod> value = (instanceData as LineToElementRule).BackTransitionDefinitionMethod;
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.SolutionSelection:
                    {
                        Bentley.RalmeNo.Objects.OptionEntry<LineToElementRule.SolutionSelection> value = (instanceData as LineToElementRule).SolutionSelect;
                        optionEntryHandle = value.OptionEntryHandle;
                    }
                    break;

                default:
                    // Unknown indices produce a null handle, so the out parameter is set on every
                    // path.
                    optionEntryHandle = null;
                    break;
            }
        }

        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
        {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                // Each case wraps the handle in a new OptionEntry of the same enum type the getter
                // reads for that index; an unknown index changes nothing.
                case PropertyIndex.BackTransitionDefinitionMethod:
                    (instanceData as LineToElementRule).BackTransitionDefinitionMethod = new Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod>(value);
                    break;

                case PropertyIndex.SolutionSelection:
                    (instanceData as LineToElementRule).SolutionSelect = new Bentley.RalmeNo.Objects.OptionEntry<LineToElementRule.SolutionSelection>(value);
                    break;
            }
        }
    }
}
