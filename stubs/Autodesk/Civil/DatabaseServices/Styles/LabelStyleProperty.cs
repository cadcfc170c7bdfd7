// Stand-in for the civil style property classes (PropertyString, PropertyBoolean, PropertyDouble, PropertyEnum<T>
// ...): one value of a label style or style component, read and set through Value.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleProperty<T>
    {
        public LabelStyleProperty() { }
        public LabelStyleProperty(T value) { Value = value; }
        public T Value { get; set; }
    }
}
