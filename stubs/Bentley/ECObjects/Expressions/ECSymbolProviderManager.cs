// Stand-in for the host's registry of expression symbol providers (Bentley.ECObjects.Expressions.ECSymbolProviderManager),
// for 019: the global manager keeps the providers, each added once; symbol documentation is copied
// from a file (or an embedded resource of the provider's assembly) into the documentation being written.
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml;

namespace Bentley.ECObjects.Expressions
{
    public class ECSymbolProviderManager
    {
        private readonly List<IECSymbolProvider> providers = new List<IECSymbolProvider>();

        public static ECSymbolProviderManager GlobalSymbolProviderManager { get; } = new ECSymbolProviderManager();

        public void AddSymbolsProvider(IECSymbolProvider provider)
        {
            if (!providers.Contains(provider))
                providers.Add(provider);
        }

        /// <summary>Copies the symbol documentation of the file (or else the assembly's resource) into writer; false when neither exists.</summary>
        public static bool AddSymbolDocumentationFromResource(XmlTextWriter writer, string documentationFile, string resourceName, Assembly assembly)
        {
            Stream stream = null;
            if (!string.IsNullOrEmpty(documentationFile) && File.Exists(documentationFile))
                stream = File.OpenRead(documentationFile);
            else if (assembly != null && resourceName != null)
                stream = assembly.GetManifestResourceStream(resourceName);
            if (stream == null)
                return false;
            using (stream)
            using (XmlReader reader = XmlReader.Create(stream))
            {
                reader.MoveToContent();
                writer.WriteNode(reader, true);
            }
            return true;
        }
    }
}
