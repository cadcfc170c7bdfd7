// Stand-in for Autodesk.Aec.PropertyData.DataType: the kind of value a property of a property set holds.
namespace Autodesk.Aec.PropertyData
{
    public enum DataType
    {
        Text,
        Real,
        Integer,
        TrueFalse,
    }
}
