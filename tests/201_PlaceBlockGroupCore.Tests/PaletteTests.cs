using System.Collections;
using System.Linq;
using System.Resources;
using Xunit;

namespace PlaceBlockGroupCore.Tests
{
    /// <summary>
    /// PlaceBlockGroup and PBGRECOVER show the WPF palette (which Mono lacks) and merge the colour theme COLORTHEME
    /// picks into its form from the pack URI "/PlaceBlockGroupCore;component/Forms/ThemeDark.xaml" or "ThemeLight.xaml":
    /// WPF reads those from the plug-in's compiled resources, where the test looks for them.
    /// </summary>
    public class PaletteTests
    {
        [Fact]
        public void PaletteThemes_AreInThePluginsResources()
        {
            var plugin = typeof(ApplicationStartup).Assembly;
            using (var reader = new ResourceReader(plugin.GetManifestResourceStream("PlaceBlockGroupCore.g.resources")))
            {
                var names = reader.Cast<DictionaryEntry>().Select(e => (string)e.Key).ToList();
                Assert.Contains("forms/themedark.baml", names);
                Assert.Contains("forms/themelight.baml", names);
            }
        }
    }
}
