// Stand-in for the host's EC image service (Bentley.EC.Presentation.Image.ImageService and ImageServiceFactory), for
// 019's iModel image provider: the image provider plug-ins registered, by plug-in id, in one service per session.
using System.Collections.Generic;
using Bentley.EC.Plugin;

namespace Bentley.EC.Presentation.Image
{
    public class ImageService
    {
        private readonly Dictionary<string, ImageProvider> providers = new Dictionary<string, ImageProvider>();

        public bool IsProviderRegistered(string pluginId)
        {
            return providers.ContainsKey(pluginId);
        }

        /// <summary>Registers the provider under its plug-in id (a later provider of the same id replaces it).</summary>
        public void AddProvider(ImageProvider provider)
        {
            providers[provider.GetECPluginIdentifier(null).ECPluginID] = provider;
        }
    }

    public static class ImageServiceFactory
    {
        private static readonly ImageService service = new ImageService();

        public static ImageService GetService()
        {
            return service;
        }
    }
}
