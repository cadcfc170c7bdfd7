// Stand-in for the civil engine's ActiveDgnModel (namespace Bentley.RalmeNo.Dgn), which no part declares: the object
// engine's data model over a host design model (a DgnModel of the host stand-in), as a connection's Model.
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Objects.DataAccess;

namespace Bentley.RalmeNo.Dgn
{
    public class ActiveDgnModel : ActiveModel
    {
        public ActiveDgnModel(DgnModel dgnModel)
        {
            DgnModel = dgnModel;
        }

        public DgnModel DgnModel { get; private set; }

        public override bool IsReadOnly
        {
            get { DgnFile file = DgnModel.GetDgnFile(); return file != null && file.IsReadOnly; }
        }

        public override bool IsIndexed { get { return false; } }

        public override string ModelName { get { return DgnModel.ModelName; } }

        public override bool IsThreeD { get { return DgnModel.Is3d; } }
    }
}
