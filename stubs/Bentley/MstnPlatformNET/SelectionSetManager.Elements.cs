// Stand-in for the host's selection set reading (Bentley.MstnPlatformNET.SelectionSetManager.NumSelected, GetElement),
// for 197_PavementMarkingTool's end caps: the elements of HostRuntime.Selection, in the order selected.
using Bentley.DgnPlatformNET;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public static partial class SelectionSetManager
    {
        public static uint NumSelected()
        {
            return (uint)HostRuntime.Selection.Count;
        }

        /// <summary>The selected element at that index (0 first) and its model; Error past the end.</summary>
        public static StatusInt GetElement(uint index, ref Bentley.DgnPlatformNET.Elements.Element element, ref DgnModelRef modelRef)
        {
            if (index >= HostRuntime.Selection.Count)
                return StatusInt.Error;
            element = Bentley.DgnPlatformNET.Elements.Element.FromData(HostRuntime.Selection[(int)index]);
            return StatusInt.Success;
        }
    }
}
