using System.Runtime.InteropServices;

namespace ACSMCOMPONENTS25Lib
{
    /// <summary>
    /// The sheet-set database as its coclass interface: what AutoCADDatabaseUtilities locks and unlocks.
    /// </summary>
    [ComImport]
    [Guid("17162FCB-39F8-4641-BDAC-F585A1108381")]
    public interface AcSmDatabase : IAcSmDatabase
    {
    }
}
