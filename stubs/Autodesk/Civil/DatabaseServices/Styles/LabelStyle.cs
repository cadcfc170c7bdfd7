// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStyle: a civil label style, a drawing object that owns
// its named components (text, line, block ...) and holds the label's layer, text style, orientation and dragged
// display. A new note label style has one text component named "Label Text".
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyle : DBObject
    {
        private string name = "";
        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }

        [AutodeskHost.HostTransient] public LabelStylePropertiesRoot Properties { get; } = new LabelStylePropertiesRoot();

        public ObjectId AddComponent(string str, LabelStyleComponentType type)
        {
            if (GetComponentsOfAnyType().Any(c => c.Name == str))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DuplicateKey, "eDuplicateKey");
            LabelStyleComponent component = type == LabelStyleComponentType.Text ? new LabelStyleTextComponent() : new LabelStyleComponent();
            component.Name = str;
            component.ComponentType = type;
            if (database == null) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotInDatabase, "eNotInDatabase");
            return database.AddObject(component, this, str);
        }

        public ObjectId[] GetComponents(LabelStyleComponentType type) =>
            GetComponentsOfAnyType().Where(c => c.ComponentType == type).Select(c => c.ObjectId).ToArray();

        public void RemoveComponent(string componentName)
        {
            var component = GetComponentsOfAnyType().FirstOrDefault(c => c.Name == componentName);
            component?.Erase();
        }

        private System.Collections.Generic.IEnumerable<LabelStyleComponent> GetComponentsOfAnyType() =>
            Owned.OfType<LabelStyleComponent>().Where(c => !c.IsErased);
    }
}
