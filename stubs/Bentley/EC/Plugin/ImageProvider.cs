// Stand-in for the host's EC image provider plug-in base (Bentley.EC.Plugin.ImageProvider), for 019's iModel image
// provider: a plug-in answering an image for a key and the key of a class's image.
using System.Drawing;
using Bentley.Collections;
using Bentley.EC.Presentation.Image;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;

namespace Bentley.EC.Plugin
{
    public abstract class ImageProvider
    {
        public abstract ECImage GetImage(RepositoryConnection connection, ImageKey imageKey, IExtendedParameters extendedParameters);

        public abstract ImageKey GetKeyFromClass(RepositoryConnection connection, IECClass ecClass, Size size, IExtendedParameters extendedParameters);

        public abstract ECPluginIdentifier GetECPluginIdentifier(ECSession session);
    }
}
