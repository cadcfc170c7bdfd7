// Stand-in for the host's COM preferences object (Application.Preferences; Autodesk.AutoCAD.Interop.AcadPreferences):
// its profiles.
namespace Autodesk.AutoCAD.Interop
{
    public class AcadPreferences
    {
        internal AcadPreferences() { }
        public AcadPreferencesProfiles Profiles { get; } = new AcadPreferencesProfiles();
        public AcadPreferencesDisplay Display { get; } = new AcadPreferencesDisplay();
    }
}
