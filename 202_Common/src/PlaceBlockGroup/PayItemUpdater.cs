using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;
using static Bentley.DgnPlatformNET.DgnModelGraphicElements;

namespace PlaceBlockGroup
{
    /// <summary>
    /// Pay Item Update (tool settings): a property of the placed cells' pay-item item type changed from one value to
    /// another on every element of the active model that carries it.
    /// </summary>
    internal static class PayItemUpdater
    {
        /// <summary>Sets the property to the new value where it holds the old one (compared exactly); the number of
        /// elements changed is reported.</summary>
        public static int Update(string propertyName, string oldValue, string newValue)
        {
            string name = propertyName;
            ECNameValidation.EncodeToValidName(ref name, true);
            int changed = 0;
            foreach (Element element in Program.ActiveDgnModel.GetGraphicElements())
            {
                var item = new CustomItemHost(element, false).GetCustomItem(PayItemItemTypes.LibraryName, PayItemItemTypes.PayItemName);
                var value = item?.GetPropertyValue(name);
                if (value == null || value.StringValue != oldValue)
                    continue;
                value.StringValue = newValue;
                item.WriteChanges();
                changed++;
            }
            Active.InfoMessage("Pay Item Update: " + changed + " element(s) changed from " + oldValue + " to " + newValue);
            return changed;
        }
    }
}
