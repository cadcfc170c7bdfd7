// Stand-in for the civil engine's string localizer contract (Bentley.RalmeNo.ResourceManager.IStringLocalizer): a string
// by key in the current UI culture.
namespace Bentley.RalmeNo.ResourceManager
{
    public interface IStringLocalizer
    {
        string GetLocalizedString(string key);
    }
}
