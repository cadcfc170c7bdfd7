using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
    /// <summary>
    /// The CADInputQueue object provides the ability to send MicroStation commands and tools access to Keyin commands. 
    /// For example, if your AddIn is a tool, you could use the QueueCommand method to start other commands, something 
    /// that you otherwise could not do without terminating your tool. 
    /// </summary>
    [ComVisible(true), ComImportAttribute(), GuidAttribute("C58E164E-1178-11d5-A90B-000000000000"), InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier()]
    public interface CadInputQueue
    {
        /// <summary>
        /// Sends a command (keyin) to MicroStation.
        /// </summary>
        /// <param name="Command">The command to send.</param>
        /// <param name="TreatLikeKeyboardInput">If true, MicroStation waits until the current command (tool) is complete before executing the command (tool).</param>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void SendCommand([In, MarshalAs(UnmanagedType.BStr)] string Command, [Optional, In] bool TreatLikeKeyboardInput);
    }
}
