// Stand-in for the civil engine's CreationContainer (Bentley.RalmeNo.GeometryModel.ObjectConverter): the container type
// under which BrowsableForTypeAttribute lists the geometry model's creation methods (DoubleEntry.CreateForUI). A marker
// type; the engine's object converter is not rebuilt.
namespace Bentley.RalmeNo.GeometryModel.ObjectConverter
{
    public sealed class CreationContainer
    {
    }
}
