// PostItemType: the SignITL item type "SignPostIT" on an element (declared nowhere in 099; written from its calls, with the
// properties SignsItemTypeLibrary gives the type).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    /// <summary>
    /// Wraps the post item type on a sign post element as text properties: pay item data, the
    /// assembly the post carries, installation details, block name, and the station and alignment
    /// it was placed on. Missing items or properties read as empty strings and make setters do
    /// nothing. Attach applies the item and stamps the placement values. GetPayItems and
    /// GetPayItemNumbers expose the single pay item number as a list, which is empty when the
    /// number is blank.
    /// </summary>
    internal class PostItemType : BaseItemType
    {
        public const string StaticTypeName = "SignPostIT";
        public override string TypeName => StaticTypeName;

        public PostItemType() { }
        public PostItemType(Element element) : base(element) { }
        public PostItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public string PayItemNumber { get => GetPropertyValue("PayItemNumber"); set => SetPropertyValue("PayItemNumber", value); }
        public string PayItemDescription { get => GetPropertyValue("PayItemDescription"); set => SetPropertyValue("PayItemDescription", value); }
        public string UnitOfMeasure { get => GetPropertyValue("UnitOfMeasure"); set => SetPropertyValue("UnitOfMeasure", value); }
        public string DesignNotes { get => GetPropertyValue("DesignNotes"); set => SetPropertyValue("DesignNotes", value); }
        public string ConstructionRemarks { get => GetPropertyValue("ConstructionRemarks"); set => SetPropertyValue("ConstructionRemarks", value); }
        public string AssemblyName { get => GetPropertyValue("AssemblyName"); set => SetPropertyValue("AssemblyName", value); }
        public string Installation { get => GetPropertyValue("Installation"); set => SetPropertyValue("Installation", value); }
        public string Mounting { get => GetPropertyValue("Mounting"); set => SetPropertyValue("Mounting", value); }
        public string State { get => GetPropertyValue("State"); set => SetPropertyValue("State", value); }
        public string SignType { get => GetPropertyValue("SignType"); set => SetPropertyValue("SignType", value); }
        public string Option { get => GetPropertyValue("Option"); set => SetPropertyValue("Option", value); }
        public string BlockName { get => GetPropertyValue("BlockName"); set => SetPropertyValue("BlockName", value); }
        /// <summary>
        /// Station and Alignment are left empty unless Attach is given them. The alignment
        /// placement stores the station text and the alignment's name here.
        /// </summary>
        public string Station { get => GetPropertyValue("Station"); set => SetPropertyValue("Station", value); }
        public string Alignment { get => GetPropertyValue("Alignment"); set => SetPropertyValue("Alignment", value); }

        /// <summary>The name the assembly list shows for the post's assembly.</summary>
        public string AssemblyDisplayName => AssemblyName;

        /// <summary>The post's pay item (none when it has no number).</summary>
        public List<PayItemEntry> GetPayItems()
        {
            // A post has at most one pay item, so the list holds zero or one entry.
            var list = new List<PayItemEntry>();
            // PayItemNumber is never null because a missing value reads as empty. A number of only
            // spaces, for example "  ", trims to length 0 and adds nothing. The stored number
            // itself is kept untrimmed.
            if (PayItemNumber.Trim().Length > 0)
                list.Add(new PayItemEntry { PayItemNumber = PayItemNumber, PayItemDescription = PayItemDescription });
            return list;
        }

        /// <summary>
        /// Projects the same zero-or-one list onto the number alone. A post whose number is " 123 "
        /// yields [" 123 "] with its spaces.
        /// </summary>
        public List<string> GetPayItemNumbers() => GetPayItems().ConvertAll(p => p.PayItemNumber);

        /// <summary>
        /// The order matters: the item is applied before the three values are set, since each
        /// setter does nothing without an applied item. Each value is written separately, so a
        /// failure partway leaves the earlier ones stored.
        /// </summary>
        public void Attach(string station, string assemblyName, string alignmentName)
        {
            AttachItem();
            Station = station;
            AssemblyName = assemblyName;
            Alignment = alignmentName;
        }

        /// <summary>The post item of the element with this id in the active model.</summary>
        public static PostItemType Query(ElementId id) => new PostItemType(ElementUtility.FindElementById((long)id));
    }
}
