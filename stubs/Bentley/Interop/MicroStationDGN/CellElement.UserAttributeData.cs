// Stand-in for the host's COM CellElement.AddUserAttributeData/GetUserAttributeData (099_BraviLia keeps the alignment a
// post was placed along in it; called with a late-bound data block, so members of the interface): the element's data
// blocks of an attribute id, kept on the element in the order added.
namespace Bentley.Interop.MicroStationDGN
{
    internal partial interface CellElement
    {
        void AddUserAttributeData(int AttributeID, DataBlock Data);

        /// <summary>The element's data blocks of the attribute id (null when it has none).</summary>
        DataBlock[] GetUserAttributeData(int AttributeID);
    }
}
