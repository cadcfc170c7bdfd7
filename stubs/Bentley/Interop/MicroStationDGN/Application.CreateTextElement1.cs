// Stand-in for the host's COM CreateTextElement1 with the rotation passed by value (as C# may pass it to the host's
// interop), for 194_ORDGeotechnicalTools; generic, as the stand-in's other by-value twins, so that Visual Basic callers
// (which can't choose between overloads differing only by ByRef) keep the by-reference form.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public TextElement CreateTextElement1<TMatrix>(_Element Template, string Text, ref Point3d Origin, TMatrix Rotation) where TMatrix : struct
        {
            Matrix3d rotation = (Matrix3d)(object)Rotation;
            return CreateTextElement1(Template, Text, ref Origin, ref rotation);
        }
    }
}
