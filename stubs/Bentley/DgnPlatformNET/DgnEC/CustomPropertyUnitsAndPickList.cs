// Stand-in for the host's item type property unit and pick list (CustomProperty.Units, PickListName; 216_Signals sets
// them as it makes its item types): kept with the property (no unit and no pick list until set).
using System.Runtime.CompilerServices;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public static class CustomPropertyUnitsAndPickList
    {
        private sealed class Extra
        {
            public DgnECUnit Units;
            public string PickListName = string.Empty;
        }

        private static readonly ConditionalWeakTable<CustomProperty, Extra> extras = new ConditionalWeakTable<CustomProperty, Extra>();

        extension(CustomProperty property)
        {
            public DgnECUnit Units
            {
                get { return extras.GetOrCreateValue(property).Units; }
                set { extras.GetOrCreateValue(property).Units = value; }
            }

            /// <summary>The name of the file's pick list the property's values are chosen from (empty: none).</summary>
            public string PickListName
            {
                get { return extras.GetOrCreateValue(property).PickListName; }
                set { extras.GetOrCreateValue(property).PickListName = value ?? string.Empty; }
            }
        }
    }
}
