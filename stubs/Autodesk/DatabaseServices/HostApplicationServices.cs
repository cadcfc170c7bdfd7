// Stand-in for Autodesk.AutoCAD.DatabaseServices.HostApplicationServices: the host's working database (the
// active document's, unless a plug-in sets another).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class HostApplicationServices
    {
        private static Database working;

        public static Database WorkingDatabase
        {
            get => working ?? ActiveDatabase;
            // Setting the active document's database back makes the working database follow the active document again.
            set => working = value == ActiveDatabase ? null : value;
        }

        private static Database ActiveDatabase => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
    }
}
