// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBObject (continued): annotative state and runtime class.
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class DBObject
    {
        private AnnotativeStates annotative = AnnotativeStates.NotApplicable;

        [AutodeskHost.HostTransient]
        public AnnotativeStates Annotative { get => annotative; set { RecordChange(); annotative = value; } }

        public RXClass GetRXClass() => RXClass.GetClass(GetType());
    }
}
