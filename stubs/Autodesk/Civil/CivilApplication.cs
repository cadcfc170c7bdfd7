// Stand-in for Autodesk.Civil.ApplicationServices.CivilApplication: the civil side of the host application.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.ApplicationServices
{
    public static class CivilApplication
    {
        /// <summary>The civil document of the active drawing (of the working database when none is open).</summary>
        public static CivilDocument ActiveDocument =>
            CivilDocument.GetCivilDocument(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database
                                           ?? HostApplicationServices.WorkingDatabase);
    }
}
