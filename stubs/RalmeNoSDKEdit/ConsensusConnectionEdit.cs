// Stand-in for the civil engine's Bentley.RalmeNo.SDK.Edit.ConsensusConnectionEdit: the editable connection to the civil
// data of the active model. GetActive gives the same connection while the active model stays the same, and a new one
// after the active model changed.
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;

namespace Bentley.RalmeNo.SDK.Edit
{
    public class ConsensusConnectionEdit : ConsensusConnection
    {
        private static ConsensusConnectionEdit s_active;
        private static DgnModel s_activeModel;

        private ConsensusConnectionEdit(DgnModel model) : base(model)
        {
        }

        public static ConsensusConnectionEdit GetActive()
        {
            DgnModel model = Session.Instance.GetActiveDgnModel();
            if (null == s_active || null == s_activeModel || s_activeModel.GetNative() != model.GetNative())
            {
                s_active = new ConsensusConnectionEdit(model);
                s_activeModel = model;
            }
            return s_active;
        }
    }
}
