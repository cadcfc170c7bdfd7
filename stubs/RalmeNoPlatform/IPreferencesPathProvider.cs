// Stand-in for the civil engine's preferences path contract (Bentley.RalmeNo.IPreferencesPathProvider), which the CAD
// layer's session manager derives from: the folder preference files are kept in (005's manipulator preferences).
namespace Bentley.RalmeNo
{
    public interface IPreferencesPathProvider
    {
        string PreferencesDirectoryPath { get; }
    }
}
