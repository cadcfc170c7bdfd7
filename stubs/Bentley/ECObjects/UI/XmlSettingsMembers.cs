// Stand-in for the host's single-value form of XML settings (Bentley.ECObjects.UI.XmlSettings GetStringFromSettings /
// AddStringToSettings), for 019's navigator options: entries of one "Settings" section.
namespace Bentley.ECObjects.UI
{
    public static class XmlSettingsMembers
    {
        private const string Section = "Settings";

        extension(XmlSettings settings)
        {
            /// <summary>The entry's value; defaultValue when it is absent.</summary>
            public string GetStringFromSettings(string name, string defaultValue)
            {
                return settings.GetSectionEntryValue(Section, name) ?? defaultValue;
            }

            public void AddStringToSettings(string name, string value)
            {
                settings.SetSectionEntryValue(Section, name, value);
            }
        }
    }
}
