// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStyleComponent: a named component of a label style
// (owned by it), anchored to the label's feature or to another component.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleComponent : DBObject
    {
        private string name = "";
        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }

        private LabelStyleComponentType componentType;
        public LabelStyleComponentType ComponentType { get => componentType; set { RecordChange(); componentType = value; } }

        [AutodeskHost.HostTransient] public LabelStyleComponentGeneral General { get; } = new LabelStyleComponentGeneral();
    }
}
