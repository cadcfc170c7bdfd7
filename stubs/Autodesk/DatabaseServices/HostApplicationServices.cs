// Stand-in for Autodesk.AutoCAD.DatabaseServices.HostApplicationServices: the host's working database (the
// active document's, unless a plug-in sets another).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class HostApplicationServices
    {
        private static Database working;

        /// <summary>The host application's services object (the stand-in's one instance).</summary>
        public static HostApplicationServices Current { get; } = new StandIn();
        private sealed class StandIn : HostApplicationServices { }

        /// <summary>The current user's registry key of the host product (under HKEY_CURRENT_USER).</summary>
        public string UserRegistryProductRootKey => @"Software\Autodesk\AutoCAD\R24.3\ACAD-4101:409";

        public static Database WorkingDatabase
        {
            get => working ?? ActiveDatabase;
            // Setting the active document's database back makes the working database follow the active document again.
            set => working = value == ActiveDatabase ? null : value;
        }

        private static Database ActiveDatabase => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
    }
}
