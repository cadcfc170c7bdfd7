// Stand-in for Autodesk.AutoCAD.Interop.AcadPreferencesProfiles: the host's user profiles; ActiveProfile is the one in
// use (the stand-in's is "<<Unnamed Profile>>" until set).
namespace Autodesk.AutoCAD.Interop
{
    public class AcadPreferencesProfiles
    {
        internal AcadPreferencesProfiles() { }
        public string ActiveProfile { get; set; } = "<<Unnamed Profile>>";
    }
}
