using System.Runtime.InteropServices;

namespace ACSMCOMPONENTS25Lib
{
    /// <summary>
    /// Base of the sheet-set component interfaces (IAcSmDatabase derives from it). Nothing here calls its
    /// members, so none are declared.
    /// </summary>
    [ComImport]
    [Guid("2F4FD7A9-8B2F-4AF0-A8F8-5B3E7C0F6D21")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAcSmComponent
    {
    }
}
