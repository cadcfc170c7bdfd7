// Stand-in for the host's key of an EC image (Bentley.EC.Presentation.Image.ImageKey), for 019's image provider: a
// moniker "Type:name" (the type says what the image is of: ECClassImage, ECInstanceImage, ECLiteralImage, ...) and the
// size asked for.
using System.Drawing;
using Bentley.ECObjects.Schema;

namespace Bentley.EC.Presentation.Image
{
    public class ImageKey
    {
        public ImageKey(string moniker)
        {
            Moniker = moniker ?? string.Empty;
            int colon = Moniker.IndexOf(':');
            Type = colon < 0 ? string.Empty : Moniker.Substring(0, colon);
        }

        public ImageKey(string type, string moniker)
        {
            Type = type;
            Moniker = moniker ?? string.Empty;
        }

        public string Type { get; }

        public string Moniker { get; }

        public Size Size { get; set; } = new Size(16, 16);

        public static string CreateECInstanceImageMoniker(string schemaName, string className)
        {
            return "ECInstanceImage:" + schemaName + "." + className;
        }

        /// <summary>The moniker of a class's image in a state (Expanded, Collapsed, ...).</summary>
        public static string CreateECClassImageMoniker(IECClass ecClass, string state)
        {
            return "ECClassImage:" + ecClass.Schema.Name + "." + ecClass.Name + (string.IsNullOrEmpty(state) ? "" : "#" + state);
        }

        public static string CreateECLiteralImageMoniker(string name)
        {
            return "ECLiteralImage:" + name;
        }
    }
}
