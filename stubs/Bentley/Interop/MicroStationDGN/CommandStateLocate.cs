// Stand-in for the host's COM command state's locate members (CommandState.StartLocate, CreateLocateCriteria,
// SetLocateCriteria), as internal extensions because the locate command interface takes the internal COM Element.
// StartLocate ends the active command and makes the locate command the active tool (its Start is called); the criteria
// set last apply to the following data points.
namespace Bentley.Interop.MicroStationDGN
{
    internal static class CommandStateLocate
    {
        /// <summary>The element types the active locate command finds.</summary>
        internal static Bentley.Host.Com.LocateCriteriaObject ActiveCriteria { get; private set; }

        internal static void StartLocate(this CommandState commandState, ILocateCommandEvents CommandHandler)
        {
            commandState.StartDefaultCommand();
            ActiveCriteria = null;
            Bentley.Host.HostRuntime.ActiveTool = CommandHandler;
            Bentley.Host.HostRuntime.Print("Tool started: " + CommandHandler.GetType().Name);
            CommandHandler.Start();
        }

        internal static LocateCriteria CreateLocateCriteria(this CommandState commandState, bool ReplaceCurrent)
        {
            return new Bentley.Host.Com.LocateCriteriaObject();
        }

        internal static void SetLocateCriteria(this CommandState commandState, LocateCriteria Criteria)
        {
            ActiveCriteria = Criteria as Bentley.Host.Com.LocateCriteriaObject;
        }
    }
}
