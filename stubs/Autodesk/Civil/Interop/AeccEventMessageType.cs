// Stand-in for Autodesk.AECC.Interop.Land.AeccEventMessageType (Civil COM interop): the kind of a message posted
// to the Civil event viewer. The parts name the error kind by two names; both stand for the same value.
namespace Autodesk.AECC.Interop.Land
{
    public enum AeccEventMessageType
    {
        aeccEventMessageError = 0,
        aeccErrorMessage = aeccEventMessageError,
        aeccEventMessageWarning = 1,
        aeccEventMessageInformation = 2
    }
}
