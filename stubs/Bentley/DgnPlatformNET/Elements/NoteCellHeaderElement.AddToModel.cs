// Stand-in for the host's note placement (Bentley.DgnPlatformNET.Elements.NoteCellHeaderElement.AddToModel(out, model)),
// for 197_PavementMarkingTool's stripe label: adds the note and the leader made with it to the model.
namespace Bentley.DgnPlatformNET.Elements
{
    public partial class NoteCellHeaderElement
    {
        /// <summary>The leader made with the note (null for a note read from a model).</summary>
        internal Element Leader { get; private set; }

        public StatusInt AddToModel(out Element leader, DgnModel model)
        {
            leader = Leader;
            TargetModel = model.Data;
            StatusInt status = AddToModel();
            if (status != StatusInt.Success || Leader == null)
                return status;
            Leader.TargetModel = model.Data;
            return Leader.AddToModel();
        }
    }
}
