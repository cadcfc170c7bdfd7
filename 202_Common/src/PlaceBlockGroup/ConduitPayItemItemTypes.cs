using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;
using Bentley.Interop.MicroStationDGN;
using Element = Bentley.Interop.MicroStationDGN.Element;

namespace PlaceBlockGroup
{
    /// <summary>
    /// The conduit pay-item item type ("ConduitIT" in the "Conduits" library, as the conduit add-in makes it) on the
    /// active file's elements: the alignment a conduit is associated with, the "Alignment" property added to an older
    /// item type, and its length computed from the element.
    /// </summary>
    internal class ConduitPayItemItemTypes
    {
        public static string PayItemName { get { return "ConduitIT"; } }
        public static string LibraryName { get { return "Conduits"; } }

        /// <summary>Records the associated alignment on the conduit; false when the element is not found or is no
        /// conduit.</summary>
        public bool AttachAlignment(Element element)
        {
            var msId = element.ID64;
            var id = new ElementId(ref msId);
            var docelm = Program.ActiveDgnModel.FindElementById(id);
            if (docelm == null)
                return false;
            var item = new CustomItemHost(docelm, false).GetCustomItem(LibraryName, PayItemName);
            if (item == null)
                return false;
            string name = "Alignment";
            ECNameValidation.EncodeToValidName(ref name, true);
            var dt = item.GetPropertyValue(name);
            if (dt != null)
            {
                dt.StringValue = AssocUtility.AssocAlignmentName;
                item.WriteChanges();
            }
            return true;
        }

        /// <summary>Adds "Alignment" to the file's conduit item type; only when it is new do the active model's elements
        /// get it.</summary>
        public void AlignmentPropertyUpdater(DgnFile dgnFile)
        {
            using (ItemTypeLibrary library = ItemTypeLibrary.FindByName(LibraryName, dgnFile))
            {
                ItemType itemType = library?.GetItemTypeByName(PayItemName);
                if (itemType == null)
                    return;

                if (AssocUtility.CreateNewProperty(itemType, "Alignment"))
                    AssocUtility.UpdateElementsWithNewProperty(itemType, LibraryName, PayItemName, "Alignment", Program.ActiveDgnModel.GetGraphicElements());
            }
        }

        /// <summary>Makes the conduit's "Length" the element's length (once; a length already computed so stays).</summary>
        public void LengthExpressionUpdater(DgnFile dgnFile)
        {
            using (ItemTypeLibrary library = ItemTypeLibrary.FindByName(LibraryName, dgnFile))
            {
                ItemType itemType = library?.GetItemTypeByName(PayItemName);
                CustomProperty lengthProperty = itemType?.GetPropertyByName("Length");
                if (lengthProperty == null)
                    return;
                if (!string.IsNullOrEmpty(lengthProperty.Expression) && lengthProperty.Expression.Contains("LinearElement_Length"))
                    return;

                lengthProperty.SetExpression("this.GetElement().LinearElement_Length");
                itemType.Library.Write();
            }
        }
    }
}
