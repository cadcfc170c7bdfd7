// Stand-in for the host's selection sets (Bentley.MstnPlatformNET.SelectionSetManager), kept in HostRuntime.Selection.
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public static partial class SelectionSetManager
    {
        /// <summary>
        /// The stub ignores modelRef; the host's selection set records each element with its model.
        /// </summary>
        public static void AddElement(Bentley.DgnPlatformNET.Elements.Element element, Bentley.DgnPlatformNET.DgnModelRef modelRef)
        {
            if (!HostRuntime.Selection.Contains(element.Data))
                HostRuntime.Selection.Add(element.Data);
        }

        public static void EmptyAll()
        {
            HostRuntime.Selection.Clear();
            HostRuntime.Print("Selection sets emptied");
        }
    }
}
