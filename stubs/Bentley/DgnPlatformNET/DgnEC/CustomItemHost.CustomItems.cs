// Stand-in for the host's CustomItemHost.CustomItems and CustomItemsCount (216_Signals lists a signal's items and refuses
// an element that already holds one): the items of the item types (of the libraries written to the element's file) whose
// values the element holds.
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class CustomItemHost
    {
        public IList<IDgnECInstance> CustomItems
        {
            get
            {
                if (element == null || element.Data.Model == null)
                    return new List<IDgnECInstance>();
                return DgnECManager.Manager.GetElementProperties(element, ECQueryProcessFlags.None).ToList();
            }
        }

        public int CustomItemsCount
        {
            get { return CustomItems.Count; }
        }
    }
}
