// Stand-in for the host's COM cell element under the interop's older namespace (MicroStationDGN.CellElement): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.CellElement, whose members it carries (internal, as that one is), and the
// members 222_SuperSection places cells with.
namespace MicroStationDGN
{
    internal interface CellElement : Bentley.Interop.MicroStationDGN.CellElement
    {
        string Name { get; }
        void Rotate(ref Point3d Pivot, double AboutX, double AboutY = 0, double AboutZ = 0);
        ElementEnumerator Drop();
        bool MoveToNextElement(bool EnterComplexElements, ref int Depth);
    }
}
