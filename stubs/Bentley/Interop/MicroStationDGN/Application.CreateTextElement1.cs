// Stand-in for the host's COM CreateTextElement1 with the rotation passed by value (as C# may pass it to the host's
// interop), for 194_ORDGeotechnicalTools.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public TextElement CreateTextElement1(_Element Template, string Text, ref Point3d Origin, Matrix3d Rotation)
        {
            return CreateTextElement1(Template, Text, ref Origin, ref Rotation);
        }
    }
}
