/*
 * Groups the three index helpers, each built with the shared Application, with the state they work
 * on: the loaded index XML, a saved copy, the index type and path, and two counters.
 */
using System.Xml;

namespace BRIVABEX.SheetInfo.Methods
{
    class Index
    {
        internal Application App;
#region Methods
        internal BRIVABEX.SheetInfo.Methods._Index.Build Build;
        internal BRIVABEX.SheetInfo.Methods._Index.Create Create;
        internal BRIVABEX.SheetInfo.Methods._Index.PrimaryComponents PrimaryComponents;
#endregion

#region Instance Variables

        internal XmlDocument IndexXmlDoc = null;
        internal XmlDocument SavedIndexXmlDoc = null;

        /// <summary>
        /// Compared case-insensitively with "PROJECT" when primary components are applied at batch
        /// finish.
        /// </summary>
        internal string IndexType = "";

        internal string IndexFullPath = "";

        internal int DgnCounter = 0;
        internal int SheetCounter = 0;
#endregion

        internal Index(Application app)
        {
            App = app;

            Build = new BRIVABEX.SheetInfo.Methods._Index.Build(app);
            Create = new BRIVABEX.SheetInfo.Methods._Index.Create(app);
            PrimaryComponents = new BRIVABEX.SheetInfo.Methods._Index.PrimaryComponents(app);
        }
    }
}
