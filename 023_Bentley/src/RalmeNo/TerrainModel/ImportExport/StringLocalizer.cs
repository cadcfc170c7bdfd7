using Bentley.RalmeNo.ResourceManager;
namespace Bentley.RalmeNo.TerrainModel.ImportExport
  {
  /// <summary>
  /// Class StringLocalizer.
  /// </summary>
  internal class StringLocalizer : StringLocalizerBase
    {
    private static StringLocalizer s_instance;
    /// <summary>
    /// Strings come from the LocalizableStrings resource embedded in this assembly.
    /// </summary>
    private StringLocalizer() : base("Bentley.RalmeNo.TerrainModel.ImportExport.LocalizableStrings", System.Reflection.Assembly.GetExecutingAssembly())
      {
      }

    /// <summary>
    /// Gets the default instance of this class.
    /// </summary>
    /// <value>The instance.</value>
    public static StringLocalizer Instance
      {
      get
        {
        // Created lazily on first access. The constructor is private, so this is the only
        // instance.
        if (s_instance is null)
          {
          s_instance = new StringLocalizer();
          }
        return s_instance;
        }
      }

    /// <summary>
    /// Gets the localized string for the given resourceString and any number of indexed parameters
    /// </summary>
    /// <param name="resourceString">The base string.</param>
    /// <param name="parameters">The parameters.</param>
    /// <returns>The localized string for the given resourceString and parameters.</returns>
    internal string GetLocalizedString(string resourceString, string[] parameters)
      {
      string s = Instance.GetLocalizedString(resourceString);
      // Placeholders are 1-based. "#1 of #2" with ["3", "5"] gives "3 of 5". An empty array
      // returns the localized text unchanged.
      for (int i = 0; i < parameters.Length; i++)
        {
        s = s.Replace("#" + (i + 1).ToString(), parameters[i]);
        }
      return s;
      }
    }
  }
